Imports System
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms

'Using a ToolStripStatusLabel in the databinding dialog causes a crash
'This is because the StatusLabel does not implement IBindableComponent
'We work around the problem by sub-classing it.

''' <summary>
''' Represent Windows status bar panel.
''' </summary>
<System.ComponentModel.ComplexBindingPropertiesAttribute("DataSource", "DataMember"), ToolboxItemAttribute("System.Windows.Forms.Design.AutoSizeToolboxItem,System.Design"), System.Windows.Forms.Design.ToolStripItemDesignerAvailabilityAttribute(System.Windows.Forms.Design.ToolStripItemDesignerAvailability.StatusStrip)> _
Public Class ToolStripStatusLabel
    Inherits System.Windows.Forms.ToolStripStatusLabel
    Implements System.Windows.Forms.IBindableComponent

#Region "Fields"

    ''' <summary>
    ''' The BindingContext.
    ''' The default is Nothing.
    ''' </summary>
    Private _context As BindingContext

    ''' <summary>
    ''' The DataBindings.
    ''' The default is Nothing.
    ''' </summary>
    Private _bindings As ControlBindingsCollection

#End Region

#Region "IBindableComponent Members"

    ''' <summary>
    ''' Gets or sets the collection of currency managers for the System.Windows.Forms.IBindableComponent.
    ''' </summary>
    ''' <returns>
    ''' The System.Windows.Forms.BindingContext for the System.Windows.Forms.IBindableComponent.
    ''' </returns>
    Public Shadows Property BindingContext() As BindingContext Implements System.Windows.Forms.IBindableComponent.BindingContext
        Get
            ' If no context has been assigned, a new private one is created. Bindings then share
            ' currency managers with other controls only when the form's context is assigned here.
            If _context Is Nothing Then
                _context = New BindingContext()
            End If
            Return _context
        End Get
        Set(ByVal value As BindingContext)
            _context = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the collection of data-binding objects for this System.Windows.Forms.IBindableComponent.
    ''' </summary>
    ''' <returns>
    ''' The System.Windows.Forms.ControlBindingsCollection for this System.Windows.Forms.IBindableComponent.
    ''' </returns>
    Public Shadows ReadOnly Property DataBindings() As ControlBindingsCollection Implements System.Windows.Forms.IBindableComponent.DataBindings
        Get
            If _bindings Is Nothing Then
                ' Created on first access and owned by this label. The Shadows members hide the
                ' inherited ones, so data binding must reach this label through its
                ' IBindableComponent members.
                _bindings = New ControlBindingsCollection(Me)
            End If
            Return _bindings
        End Get
    End Property

#End Region

End Class
