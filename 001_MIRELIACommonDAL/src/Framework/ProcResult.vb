Imports System.Timers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Framework

    <Serializable>
    Public Class ProcResult
        Inherits Proc
        Implements IDisposable, ICloneable

#Region "Constructors"

        ''' <summary>
        ''' DMLItem starts as Nothing, and Dispose checks for that before disposing it.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Initialize [DMLItem]
            DMLItem = Nothing
        End Sub

#End Region

#Region " Methods "

        Public Shadows Function Clone() As Object Implements System.ICloneable.Clone
            Dim o As ProcResult = CType(Me.MemberwiseClone(), ProcResult)

            ' Clone the members that should be copies.
            'Clone the base class
            Dim t As Type = MyBase.GetType()
            Dim mi As Reflection.MethodInfo = t.GetMethod("Clone", Reflection.BindingFlags.FlattenHierarchy Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

            Return mi.Invoke(Me, New Object(-1) {})
        End Function

#End Region

#Region "Variables & Properties"

        Public Success As Boolean
        Public IsMaxRows As Boolean

        Public Information As Text.StringBuilder

        ''' <summary>
        ''' NonSerialized: both tables are left out when a result is serialized and come back as
        ''' Nothing.
        ''' </summary>
        <NonSerialized>
        Public MasterData As DataTable
        <NonSerialized>
        Public MasterData_NET As DataSet

        Public ProcType As Enums.ProcType

        Public DMLItem As DMLItem

        Public CacheItemListCount As Integer

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean

        ''' <summary>
        ''' This level's tables and DMLItem are released first, then MyBase.Dispose clears
        ''' Parameters and disposes CacheItem. Each level keeps its own private disposedValue, so a
        ''' repeated Dispose still reaches the base call, where that level's own guard stops it.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed resources
                    MasterData?.Dispose()

                    If MasterData_NET IsNot Nothing Then MasterData_NET.Dispose()

                    If DMLItem IsNot Nothing Then DMLItem.Dispose()
                End If
            End If

            ' dispose unmanaged resources

            Me.disposedValue = True

            MyBase.Dispose(disposing)
        End Sub

#Region " IDisposable Support "

        ' DO NOT CHANGE THIS CODE.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

    End Class

End Namespace
