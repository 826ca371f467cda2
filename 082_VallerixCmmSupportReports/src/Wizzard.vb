Imports Vallerix.Cmm.Support.Services

''' <summary>
''' Holds data collected in each Report page
''' </summary>
''' <remarks></remarks>
Public Structure INIDatas
    ''' <summary>
    ''' Being a Structure, editing a copy read from a list leaves the stored entry unchanged; a new
    ''' one starts with Name and Value as Nothing.
    ''' </summary>
    Dim Name As String
    ''' <summary>
    ''' Numbers are kept as text here and must be parsed by the reader.
    ''' </summary>
    Dim Value As String
End Structure

''' <summary>
''' Content of a wizzard page of reports
''' </summary>
''' <remarks></remarks>
Public Interface IReportContent
    Inherits IWizzardContent

    ''' <summary>
    ''' Content is ready, do next content
    ''' </summary>
    ''' <param name="sender">Speaker of this event</param>
    ''' <param name="e">empty</param>
    ''' <remarks></remarks>
    Event NextContent(ByVal sender As IReportContent, ByRef e As EventArgs)
    ''' <summary>
    ''' Content is ready, do next motor
    ''' </summary>
    ''' <param name="sender">Speaker of this event</param>
    ''' <param name="e">empty</param>
    ''' <remarks></remarks>
    Event NextMotor(ByVal sender As IReportContent, ByRef e As EventArgs)
    ''' <summary>
    ''' Content is ready, go back to the previous motor
    ''' </summary>
    ''' <param name="sender">Speaker of this event</param>
    ''' <param name="e">empty</param>
    ''' <remarks></remarks>
    Event BackMotor(ByVal sender As IReportContent, ByRef e As EventArgs)
    ''' <summary>
    ''' Entries are typed Object, so each must be cast when read.
    ''' </summary>
    Property DataCollection() As List(Of Object)
End Interface
