Partial Class ServiceUI

    Protected tsmi As ToolStripMenuItem
    Protected tsb As ToolStripButton
    Protected tsmiSettings As ToolStripMenuItem

End Class
