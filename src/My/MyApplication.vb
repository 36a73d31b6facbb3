Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Logs the error details, then keeps the application running instead of letting it close
        ''' after the unhandled exception.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            '**************************************************************
            '*
            '* Format the error message for general presentation and
            '* save a gerneal text file to disk with the error details 
            '* and pc state.
            '*
            '**************************************************************
            Call Base.clsError.FormatErrorText(e.Exception, "")

            'Stop the app from dying immediately after an unhandled exception
            e.ExitApplication = False
        End Sub
    End Class
End Namespace
