' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports System.IO
Imports PdfSharp.Fonts

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>
    ''' Gives PDFsharp a sans-serif TrueType font from the system's font folders (Arial on Windows,
    ''' Liberation Sans or DejaVu Sans on Linux) for whatever family a report asks for.
    ''' </summary>
    Friend Class ReportFontResolver
        Implements IFontResolver

        Friend Const FAMILY As String = "Arial"

        ' regular, bold, italic, bold italic
        Private Shared ReadOnly Faces As String()() = {
            New String() {"arial.ttf", "arialbd.ttf", "ariali.ttf", "arialbi.ttf"},
            New String() {"LiberationSans-Regular.ttf", "LiberationSans-Bold.ttf", "LiberationSans-Italic.ttf", "LiberationSans-BoldItalic.ttf"},
            New String() {"DejaVuSans.ttf", "DejaVuSans-Bold.ttf", "DejaVuSans-Oblique.ttf", "DejaVuSans-BoldOblique.ttf"}}
        Private Shared ReadOnly Files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly Lock As New Object

        Friend Shared Sub Register()
            SyncLock Lock
                If GlobalFontSettings.FontResolver IsNot Nothing Then Return
                For Each folder In {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
                    If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Continue For
                    For Each f In Directory.EnumerateFiles(folder, "*.ttf", SearchOption.AllDirectories)
                        If Not Files.ContainsKey(Path.GetFileName(f)) Then Files(Path.GetFileName(f)) = f
                    Next
                Next
                GlobalFontSettings.FontResolver = New ReportFontResolver()
            End SyncLock
        End Sub

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            For Each face In Faces
                Dim wanted = face(If(bold, 1, 0) + If(italic, 2, 0))
                If Files.ContainsKey(wanted) Then Return New FontResolverInfo(wanted)
                If Files.ContainsKey(face(0)) Then Return New FontResolverInfo(face(0), bold, italic)
            Next
            Throw New InvalidOperationException("No TrueType font found for the report (Arial, Liberation Sans or DejaVu Sans).")
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(Files(faceName))
        End Function

    End Class

End Namespace
