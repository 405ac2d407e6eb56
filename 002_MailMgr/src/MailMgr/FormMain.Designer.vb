Namespace MailMgr
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private menuStrip1 As System.Windows.Forms.MenuStrip
    Private menuFile As System.Windows.Forms.ToolStripMenuItem
    Private menuFileLine1 As System.Windows.Forms.ToolStripSeparator
    Private menuFileLine2 As System.Windows.Forms.ToolStripSeparator
    Private menuFolder As System.Windows.Forms.ToolStripMenuItem
    Private menuFolderLine1 As System.Windows.Forms.ToolStripSeparator
    Private menuFolderLine2 As System.Windows.Forms.ToolStripSeparator
    Private menuMail As System.Windows.Forms.ToolStripMenuItem
    Private menuMailLine1 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine2 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine3 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine4 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine5 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine6 As System.Windows.Forms.ToolStripSeparator
    Private menuMailLine7 As System.Windows.Forms.ToolStripSeparator
    Private menuTool As System.Windows.Forms.ToolStripMenuItem
    Private menuToolLine1 As System.Windows.Forms.ToolStripSeparator
    Private menuToolLine2 As System.Windows.Forms.ToolStripSeparator
    Private menuHelp As System.Windows.Forms.ToolStripMenuItem
    Private toolStripButton1 As System.Windows.Forms.ToolStripButton
    Private toolStripButton2 As System.Windows.Forms.ToolStripButton
    Private toolStripButton3 As System.Windows.Forms.ToolStripButton
    Private toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private toolStripButton4 As System.Windows.Forms.ToolStripButton
    Private toolStripButton5 As System.Windows.Forms.ToolStripButton
    Private toolStripButton6 As System.Windows.Forms.ToolStripButton
    Private toolStripButton7 As System.Windows.Forms.ToolStripButton
    Private statusStrip1 As System.Windows.Forms.StatusStrip
    Private splitContainer1 As System.Windows.Forms.SplitContainer
    Private splitContainer2 As System.Windows.Forms.SplitContainer
    Private labelHeader2 As System.Windows.Forms.Label
    Private labelHeader1 As System.Windows.Forms.Label
    Private imageTreeView As System.Windows.Forms.ImageList
    Private imageListViewMessage As System.Windows.Forms.ImageList
    Private imageListPartMessage As System.Windows.Forms.ImageList
    Private toolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel

    Private Const CRLF As String = ControlChars.CrLf

    Private _currentDragOverNode As TreeNode
    Private _currentNodeEnterTicks As Long

End Class
End Namespace
