' Base class for driver settings that persist in INI files through the Win32 profile-string API.
' Derived classes set confFile, read values with w32GetConfString or w32GetConfValue, and store
' them with w32SetConfString. Numeric reads pass through glbConvToDP, so a comma used as the
' decimal separator still parses.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Namespace Vallerix.BrileLin.Driver

  Public MustInherit Class Settings

#Region " Attributes "

    ''' <summary>
    ''' Derived constructors must set this before any read or write helper is used.
    ''' </summary>
    Protected confFile As String
    Protected Const CONFIG_FILE_NAME As String = "config.ini"

#End Region

#Region " Windows32 API Declarations "

    ' getting configuration settings from ini file

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
                    (ByVal lpApplicationName As String, _
                     ByVal lpKeyName As String, ByVal lpDefault _
                     As String, ByVal lpReturnedString As String, _
                     ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ' writing configuration settings in ini file

    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
                     ByVal lpKeyName As String, _
                     ByVal lpstring As String, _
                     ByVal lpFileName As String) As Integer
#End Region

#Region " Config File Procedures "

    ' Get a string from an ini file (configuration file)

    Protected Function w32GetConfString(ByVal confFile As String, ByRef sect As String, ByRef Item As String, ByRef defl As String) As String

      ' The 132-character buffer caps what can be read, so a longer value comes back truncated.
      ' The count returned by the API is used with Mid to cut off the unused padding.
      Dim rStr As New VB6.FixedLengthString(132)
      Dim rVal As Short
      Dim retstring As String

      rVal = GetPrivateProfileString(sect, Item, defl, rStr.Value, Len(rStr.Value), confFile)

      retstring = Mid(rStr.Value, 1, rVal)

      Return retstring

    End Function

    Protected Function w32GetConfValue(ByVal confFile As String, ByRef sect As String, ByRef Item As String, ByRef defl As String) As Double

      Dim rStr As New VB6.FixedLengthString(132)
      Dim rVal As Short
      Dim RetValue As Double

      Try
        rVal = GetPrivateProfileString(sect, Item, defl, rStr.Value, Len(rStr.Value), confFile)

        ' A zero count means nothing was copied, so the default text itself is converted. Val
        ' stops at the first non-numeric character, so "0,5" gives 0.5 and "38400x" gives 38400.
        If rVal = 0 Then
          RetValue = Val(Me.glbConvToDP(defl))
        Else
          RetValue = Val(Me.glbConvToDP(Mid(rStr.Value, 1, rVal)))
        End If

      Catch ex As System.Exception
        ' On failure a message box is shown and 0 is returned.
        MsgBox(ex.ToString, MsgBoxStyle.Critical, "w32GetConfValue")
      End Try
      Return RetValue

    End Function

    ' Set a string into an ini file (configuration file)

    Protected Function w32SetConfString(ByVal confFile As String, ByRef sect As String, ByRef Item As String, ByRef value As String) As Boolean
      Dim retVal As Short
      Try
        retVal = CShort(WritePrivateProfileString(sect, Item, value, confFile))
      Catch ex As System.Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical, "w32SetConfString")
      End Try
      ' The result is True only when the API returns a nonzero value, which is how it reports
      ' success.
      Return retVal <> 0
    End Function

#End Region

    ''' <summary>
    ''' Replaces every comma with a dot, because Val accepts only '.' as a decimal separator; e.g.
    ''' "1,25" becomes "1.25". The loop ends when InStr returns 0.
    ''' </summary>
    Private Function glbConvToDP(ByRef txt As String) As String

      Dim x As String = txt, temp As Short
      temp = InStr(x, ",")

      While temp
        Mid(x, temp, 1) = "."
        temp = InStr(x, ",")
      End While

      Return (x)

    End Function

  End Class

End Namespace
