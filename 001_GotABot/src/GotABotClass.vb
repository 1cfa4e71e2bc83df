' Forms the designer-side part of a Windows Forms window: it ties the menu items to event handling
' and releases the component container and the map bitmap when the form is disposed. Option
' Explicit On makes every variable need a declaration.
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class GotABotClass
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed objects are released only on an explicit Dispose call, where disposing is
            ' True. bmpMap is released only when the component container also exists, so without
            ' components the bitmap is not disposed here.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                bmpMap.Dispose()
            End If
        Finally
            ' This call sits in Finally so the base form still releases its window handle even if
            ' disposing the container or bitmap throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach to each menu item's events through Handles clauses.
    ''' </summary>
    Friend WithEvents mnuEnableYRotation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableGotAGlyph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableAVM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRangeCalibration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowDebugGraphics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSimulatedMovement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecognitionTime As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnableLocalizationWhileMoving As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLocalVideoDelay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAllowRoboRealmToControlBot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewsURL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWeatherURL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLocalize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSLAM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDockConfigure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KinectConfigureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPCVoice As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Dim at class level makes this field Private to this class.
    ''' </summary>
    Dim tmcMouseDown As modPublicDeclarations.typeMapCoordinate 'This is the coordinate being held down while moving the mouse

End Class
