' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which can't be
' had here. It holds only the member that the program calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>
        ''' Gives back the font made bold, or not bold, keeping its other styles.
        ''' </summary>
        Public Function FontChangeBold(ByVal CurrentFont As Font, ByVal Bold As Boolean) As Font
            Dim style As FontStyle = If(Bold, CurrentFont.Style Or FontStyle.Bold, CurrentFont.Style And Not FontStyle.Bold)
            Return New Font(CurrentFont, style)
        End Function

    End Module

End Namespace
