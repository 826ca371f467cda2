' Represents a controller firmware version as major and minor numbers plus a letter revision,
' either parsed from text such as "1.16G" or set directly. Parse walks the string once as a
' three-state machine and, when given an instance, builds its fields digit by digit. The String
' constructor passes itself, so parsing fills its own fields. ToString rebuilds the text as major,
' a dot, minor and revision.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Vallerix.Pmac.Client
Imports Vallerix.BrileLin.Driver.Settings

Namespace Vallerix.BrileLin.Driver
<ComClass(PmacVersion.ClassId, PmacVersion.InterfaceId, PmacVersion.EventsId)> _
Public Class PmacVersion

  Public Const ClassId As String = "593697C6-A328-40cd-9EF4-A23700BF9564"
  Public Const InterfaceId As String = "5DD904E6-1304-4bb3-8139-3714F5037FC0"
  Public Const EventsId As String = "2826BDAA-7115-42d2-B96C-F4C61B55C135"

  Private _major As Short 'Meaning Base version of PMAC
  Private _minor As Short 'Version = 1: No kines compiler; version = 2: with kines compiler
  Private _revision As String 'Version letter after version number

  Public Sub New()
  End Sub

  Public Sub New(ByVal major As Short, ByVal minor As Short, ByVal revision As String)
    _major = major
    _minor = minor
    _revision = revision
  End Sub

  Public Sub New(ByVal version As String)
    Parse(version, Me)
  End Sub

  'This function is to parse a string meaning a version of a PMAC, version format "n.nx", where n is a digit.  Dot Character '.'
  'could be substituted for anyother sign.
  Public Shared Function Parse(ByVal version As String, Optional ByRef versionObj As PmacVersion = Nothing) As Boolean

    If Not version Is Nothing Then
      Dim c As Char
      Dim vs As Short

      ' Trace of "1.16G": '1' makes major 1, '.' moves to minor, '1' and '6' make minor 16, and
      ' 'G' starts the revision and moves to state 2, giving 1, 16, "G".
      For Each c In version.ToCharArray
        Select Case vs
          Case 0 'Major
            If Char.IsDigit(c) Then
              If versionObj IsNot Nothing Then
                ' Each digit is appended to the decimal text of the current value, so a fresh 0
                ' becomes 1 via "01". An instance that already holds values gets digits appended
                ' to them, and a number past 32767 makes CShort throw.
                versionObj._major = CShort(CStr(versionObj._major) & c)
              End If
            ElseIf Char.IsPunctuation(c) Then
              vs = 1
            Else
              Throw New Exception("Version not in the right format n.nx")
            End If
          Case 1 'Minor
            If Char.IsDigit(c) Then
              If versionObj IsNot Nothing Then
                versionObj._minor = CShort(CStr(versionObj._minor) & c)
              End If
            ElseIf Char.IsLetter(c) Then
              If versionObj IsNot Nothing Then
                versionObj._revision &= c
              End If
              vs = 2
            Else
              Throw New Exception("Version not in the right format n.nx")
            End If
          Case 2 'Revision
            If Char.IsLetter(c) Then
              If versionObj IsNot Nothing Then
                versionObj._revision &= c
              End If
            Else
              Throw New Exception("Version not in the right format n.nx")
            End If
        End Select
      Next

      Parse = True
    End If
    Return CType(Parse, Boolean)
  End Function

#Region "Properties"
  Public Property Major() As Short
    Get
      Return _major
    End Get
    Set(ByVal value As Short)
      _major = value
    End Set
  End Property
  Public Property Minor() As Short
    Get
      Return _minor
    End Get
    Set(ByVal value As Short)
      _minor = value
    End Set
  End Property
  Public Property Revision() As String
    Get
      Return _revision
    End Get
    Set(ByVal value As String)
      _revision = value
    End Set
  End Property

#End Region

#Region "Methods"
  Public Overrides Function ToString() As String
    ' _revision is Nothing when no letter was parsed, and concatenation treats it as empty, so
    ' version 1.16 prints as "1.16".
    Return CStr(_major) & "." & CStr(_minor) & _revision
  End Function
#End Region

End Class
End Namespace
