' Stand-in for the members of Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility
' library, not to be had here) that TorteRio calls: list items by index and twips to pixels.
Imports System.Windows.Forms

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        ''' <summary>The text of item index of a ListBox.</summary>
        Public Function GetItemString(ByVal listControl As Control, ByVal index As Integer) As String
            Return CStr(CType(listControl, ListBox).Items(index))
        End Function

        ''' <summary>Replaces item index of a ListBox with text.</summary>
        Public Sub SetItemString(ByVal listControl As Control, ByVal index As Integer, ByVal text As String)
            CType(listControl, ListBox).Items(index) = text
        End Sub

        ''' <summary>Twips to pixels across, at the screen's resolution (15 twips a pixel at 96 dpi).</summary>
        Public Function TwipsToPixelsX(ByVal twips As Double) As Double
            Using g As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return twips * g.DpiX / 1440
            End Using
        End Function
    End Module

End Namespace
