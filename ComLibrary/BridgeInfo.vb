''' <summary>
''' Holds a bridge's ID and version string for display. ToString shows the ID alone when the version
''' is empty, and otherwise the ID followed by the version.
''' </summary>
Public Class BridgeInfo
    Public Version As String
    Public BridgeID As String
    Sub New(ByVal BridgeID_Ref As String, ByVal Version_Ref As String)
        Me.BridgeID = BridgeID_Ref
        Me.Version = Version_Ref
    End Sub

    Public Overrides Function ToString() As String
        If Version = "" Then
            Return Me.BridgeID
        End If

        Return Me.BridgeID & "  Version: " & Version
    End Function
End Class
