' Stand-in for the vendor assembly POSAuthorizeAndMessageModule: the POS program's message dialogs (here written to the POS log, no window).

Namespace POSAuthorizeAndMessageModule

    Public Class POSFrontAuthorizeAndMessage

        ''' <summary>Writes title and message to the POS log instead of showing a modal window; returns OK.</summary>
        Public Shared Function MessageDialog(message As String, title As String, icon As MessageBoxIcon) As DialogResult
            FrontUtil.clsUtilData.WriteDataToLogFile(title, message)
            Return DialogResult.OK
        End Function

    End Class

End Namespace
