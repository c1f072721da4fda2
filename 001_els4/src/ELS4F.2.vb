Imports skwcomm4.FuncsC
Imports els4.CONSTS

Partial Friend Class els4F
  Inherits System.Windows.Forms.Form

  'Является обязательной для конструктора форм Windows Forms

  Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

  ''' <summary>
  ''' Closing counts as user-started unless another mode is set.
  ''' </summary>
  Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
  Private WithEvents cmEdit As New ContextMenuStrip

  Public Sub New()
    InitializeComponent()
  End Sub

  'Форма переопределяет dispose для очистки списка компонентов.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Release components only on explicit Dispose, not finalization; components is Nothing when
    ' none were added.
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

End Class
