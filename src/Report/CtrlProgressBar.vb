Namespace Report
    ''' <summary>
    ''' Drives the dialog's progress bar while a report is made.
    ''' </summary>
    Public Class CtrlProgressBar
        Private mProgressBar As ProgressBar
        Private mGroupBox As GroupBox

        Public Sub Initialize(ByVal progressBar As ProgressBar, ByVal groupBox As GroupBox)
            mProgressBar = progressBar
            mGroupBox = groupBox
        End Sub

        Public Sub ProgressBegin(ByVal steps As Integer)
            mProgressBar.Value = 0
            mProgressBar.Maximum = steps
        End Sub

        Public Sub PerformStep()
            mProgressBar.PerformStep()
            ' The report is made on the dialog's thread, so redraw now.
            mGroupBox.Update()
        End Sub

        Public Sub ProgressEnd()
            mProgressBar.Value = 0
        End Sub
    End Class
End Namespace
