Option Explicit On
Option Infer On
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace ZaldaTix.WinForms

    ''' <summary>
    ''' Adds Tab support for the DevExpress ToolStripPanel
    ''' This works on the classic XTraToolbars, the Xtra Menu system
    ''' Will not work on the ribbon as the tabstop is forced to false
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ToolStripPanel2
        Inherits System.Windows.Forms.ToolStripPanel

        'See MSDN for Enabling Win32 Visual Styles and Tab-Order-dependent messages 
        '    (http://msdn.microsoft.com/en-us/library/system.windows.forms.tabstop.aspx)
        Public Sub New()
            'Allow the ToolStrip to receive focus if the TabStop property is set to True.
            Me.TabStop = True
            ' Selectable lets the panel take focus. Without it, TabStop alone would not bring the
            ' panel into the tab order.
            Me.SetStyle(ControlStyles.Selectable, True)
        End Sub

        ''' <summary>
        ''' Re-declared only to show TabStop in the designer's property grid. Both accessors pass
        ''' straight to the base property, so the value is the same through either type.
        ''' </summary>
        <Browsable(True)> _
        Public Overloads Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal value As Boolean)
                MyBase.TabStop = value
            End Set
        End Property

    End Class

End Namespace
