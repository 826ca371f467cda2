Imports Vallerix.BrileLin.Driver.Communication
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller


''' <summary>
''' Inside this namespace the bare name Exception resolves to this class rather than
''' System.Exception, so "Throw New Exception" here raises this type, and code that must catch
''' everything names System.Exception explicitly. Each constructor only forwards its arguments
''' to the base class.
''' </summary>
Public Class Exception : Inherits System.Exception

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <param name="message" type="System.String">
    ''' <para>
    ''' The message that describes the error.
    ''' </para>
    ''' </param>
    Public Sub New(ByVal message As System.String)
        MyBase.New(message)
    End Sub

    ''' <param name="message" type="System.String">
    ''' <para>
    ''' The message that describes the error.
    ''' </para>
    ''' </param>
    ''' <param name="innerException" type="System.Exception">
    ''' <para>
    ''' If innerException is provided when constructing an exception, then
    ''' that exception is considered to be the direct cause of the error
    ''' detected by the code that threw the new exception. The current
    ''' exception should then provide only the higher-level view of the
    ''' problem. For example, if you throw an exception to indicate an error
    ''' from your application's data layer, then the original data layer
    ''' exception would be passed in as the innerException so that the cause
    ''' of the error is explicit.
    ''' </para>
    ''' </param>
    Public Sub New(ByVal message As System.String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
