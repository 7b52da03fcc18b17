Imports System
Imports System.Globalization
Imports System.Runtime.InteropServices

Public Class LocalizationUtilities
#Region " Fields "
    ''' <summary>
    ''' Windows call that returns the user's locale ID.
    ''' </summary>
    Public Declare Function GetUserDefaultLCID Lib "kernel32.dll" () As Integer
    'It will buffer changes to the system's currency & numbers
    'information to improve performance because calls to
    'GetUserDefaultLCID are expensive
    Private Shared m_ciOld As New CultureInfo(GetUserDefaultLCID())
#End Region

#Region " Methods "
    ''' <summary>
    ''' Listens for changes to the system's number and currency settings and if it has changed
    ''' update our cached CultureInfo object to reflect those changes
    ''' </summary>
    ''' <remarks>
    ''' Sample usage: within the override to the WndProc method on a form or UserControl pass
    ''' the Msg From this method as part of the Message you pass to WndProc
    ''' </remarks>
    Public Shared Sub UpdateCachedCultureInfo(ByRef m As System.Windows.Forms.Message)
        Const WM_WININICHANGE As Integer = &H1A

        ' For this message, LParam may point to the name of the changed section. "intl" means the
        ' regional settings changed.
        If m.Msg = WM_WININICHANGE Then
            If m.LParam <> IntPtr.Zero Then
                Dim settingString As String
                settingString = Marshal.PtrToStringAuto(m.LParam)

                If settingString = "intl" Then
                    Dim lcid As Integer

                    lcid = GetUserDefaultLCID()

                    ' Rebuilt also when only the separators changed under the same locale ID.
                    m_ciOld.ClearCachedData()
                    m_ciOld = New CultureInfo(lcid)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Convert an input string into culture specific decimal separator
    ''' </summary>
    ''' <param name="numberString"></param>
    ''' <returns>a localized numerical string</returns>
    ''' <remarks></remarks>    
    Public Shared Function ConsiderLocalSettings(ByVal numberString As String) As String
        ' Replaces every "." with the cached culture's separator, so "1234.56" becomes "1234,56"
        ' where the separator is a comma. A Nothing input throws.
        Dim strLocalSeparator As String = m_ciOld.NumberFormat.NumberDecimalSeparator

        Return numberString.Replace(".", strLocalSeparator)
    End Function
#End Region
End Class
