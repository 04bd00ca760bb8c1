Imports System.Drawing
Imports MIRELIA.Common.DAL.Constants

Namespace Global.MIRELIA.Common.Helpers

    ''' <summary>
    ''' Back and fore colours for a TrafficLight ID (Enums.TrafficLight), as status boxes show them.
    ''' </summary>
    Public Module TrafficLightHelper

        ''' <summary>
        ''' Amber is drawn as Orange and Blue as RoyalBlue.
        ''' </summary>
        Public Function TrafficLightBGColour(trafficLightID As Integer) As Color
            ' Casting an Integer to the enum never fails, so an ID with no member falls through to
            ' Case Else.
            Select Case CType(trafficLightID, TrafficLight)
                Case TrafficLight.Green : Return Color.Green
                Case TrafficLight.Amber : Return Color.Orange
                Case TrafficLight.Red : Return Color.Red
                Case TrafficLight.Blue : Return Color.RoyalBlue
                Case TrafficLight.Yellow : Return Color.Yellow
                Case TrafficLight.Grey : Return Color.Gray
                Case TrafficLight.DarkGrey : Return Color.DimGray
                Case TrafficLight.Purple : Return Color.Purple
                Case TrafficLight.Brown : Return Color.SaddleBrown
                Case TrafficLight.Black : Return Color.Black
                Case TrafficLight.GreyedOut : Return Color.Gainsboro
                Case TrafficLight.Cyan : Return Color.Cyan
                Case TrafficLight.LightPurple : Return Color.Plum
                Case TrafficLight.DarkBlue : Return Color.DarkBlue
                ' An unknown ID gets a White back colour, and TrafficLightFGColour gives it Black
                ' text.
                Case Else : Return Color.White
            End Select
        End Function

        ''' <summary>
        ''' White on the dark back colours, dark grey on GreyedOut, black on the others.
        ''' </summary>
        Public Function TrafficLightFGColour(trafficLightID As Integer) As Color
            Select Case CType(trafficLightID, TrafficLight)
                ' These eight are the dark back colours from TrafficLightBGColour; a new dark
                ' colour added there needs to be listed here as well.
                Case TrafficLight.Green, TrafficLight.Red, TrafficLight.Blue, TrafficLight.DarkGrey, TrafficLight.Purple,
                     TrafficLight.Brown, TrafficLight.Black, TrafficLight.DarkBlue
                    Return Color.White
                ' The light Gainsboro back colour gets DimGray text.
                Case TrafficLight.GreyedOut : Return Color.DimGray
                ' Amber, Yellow, Grey, Cyan, LightPurple and any other ID get Black text.
                Case Else : Return Color.Black
            End Select
        End Function

    End Module

End Namespace
