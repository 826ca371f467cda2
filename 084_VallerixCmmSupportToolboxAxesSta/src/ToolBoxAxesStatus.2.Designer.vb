Partial Class ToolBoxAxesStatus
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

End Class
