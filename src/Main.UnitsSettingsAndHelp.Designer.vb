Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents RAWToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents METRICToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents INCHToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbPlayer As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenPlayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbOpenCourse As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExitWithoutSavingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbStatusFlagsGraph As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenStatusFlagsGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoMoveNewLogsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BorderlessGraphViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadGPXFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenGPXFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MinimizeAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestoreAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tslblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerResetStatusText As System.Windows.Forms.Timer
    Friend WithEvents ImportConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportSettingsFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsddbConfig As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbmConfig1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbmConfig2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbmConfig3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbmConfig4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbmConfig5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StickPotisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbSticksPotis As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogDirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetLocalLogDirectroyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReloadDirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImportFromMKToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbReload As System.Windows.Forms.PictureBox
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IxdaNiaWikipageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpInfolinksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GPXTagsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
