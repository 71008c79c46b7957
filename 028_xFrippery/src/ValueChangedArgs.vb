' Defines cancelable event-argument classes, derived from CancelEventArgs, that carry either an
' old/new pair or a single value of an anchor, alignment, font or control type, some also with a
' list index. A sender fills one, raises a Before event, then reads back Cancel and the possibly
' rewritten NewValue, Value or Index. ControlCollection uses ControlEventArgs,
' IndexControlEventArgs and IndexControlChangeEventArgs this way. Constructors chain to the
' parameterless or Cancel-taking base constructor before assigning values, so Cancel is False
' unless passed. KeyEventArgs instead extends the Windows Forms key arguments with an ID that
' raises its own change events.
Option Explicit On
Option Strict On
Option Infer Off

#Region "CLS"
''' <summary>
''' Carries the anchor before and after a requested change. The setters are plain stores with no
''' validation, which lets a handler rewrite NewValue before the sender reads it back.
''' </summary>
<CLSCompliant(True)> _
  Public Class AnchorChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  ''' <summary>
  ''' Backing fields, reachable directly from the assembly, so they can be set without going through
  ''' the properties.
  ''' </summary>
  Protected Friend msngOldValue As System.Windows.Forms.AnchorStyles
  Protected Friend msngNewValue As System.Windows.Forms.AnchorStyles

  Public Property OldValue() As System.Windows.Forms.AnchorStyles
    Get
      Return msngOldValue
    End Get
    Set(ByVal value As System.Windows.Forms.AnchorStyles)
      msngOldValue = value
    End Set
  End Property

  ''' <summary>
  ''' The new value, which is the user or code request
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property NewValue() As System.Windows.Forms.AnchorStyles
    Get
      Return msngNewValue
    End Get
    Set(ByVal value As System.Windows.Forms.AnchorStyles)
      msngNewValue = value
    End Set
  End Property

  ''' <summary>
  ''' Leaves Cancel False and both values at the AnchorStyles zero value until assigned.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub


  ''' <summary>
  ''' Passes the starting Cancel flag to the base class and leaves both values at zero.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Chains to the parameterless constructor first, so the base sets Cancel before the values are
  ''' stored.
  ''' </summary>
  Public Sub New(ByVal OldValue As System.Windows.Forms.AnchorStyles, ByVal NewValue As System.Windows.Forms.AnchorStyles)
    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Same as the pair constructor but with a starting Cancel flag.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As System.Windows.Forms.AnchorStyles, _
                 ByVal NewValue As System.Windows.Forms.AnchorStyles)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Single-value anchor variant for events that report one value rather than a change.
''' </summary>
<CLSCompliant(True)> _
Public Class AnchorEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngValue As System.Windows.Forms.AnchorStyles

  ''' <summary>
  ''' A value
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property Value() As System.Windows.Forms.AnchorStyles
    Get
      Return msngValue
    End Get
    Set(ByVal value As System.Windows.Forms.AnchorStyles)
      msngValue = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' The argument named NewValue becomes Value; there is no old value to hold.
  ''' </summary>
  Public Sub New(ByVal NewValue As System.Windows.Forms.AnchorStyles)
    Me.New()
    Me.Value = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As System.Windows.Forms.AnchorStyles)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' ContentAlignment counterpart of the anchor change args, built and chained the same way.
''' </summary>
<CLSCompliant(True)> _
Public Class ContentAlignmentChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngOldValue As System.Drawing.ContentAlignment
  Protected Friend msngNewValue As System.Drawing.ContentAlignment

  Public Property OldValue() As System.Drawing.ContentAlignment
    Get
      Return msngOldValue
    End Get
    Set(ByVal value As System.Drawing.ContentAlignment)
      msngOldValue = value
    End Set
  End Property

  ''' <summary>
  ''' The new value, which is the user or code request
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property NewValue() As System.Drawing.ContentAlignment
    Get
      Return msngNewValue
    End Get
    Set(ByVal value As System.Drawing.ContentAlignment)
      msngNewValue = value
    End Set
  End Property

  ''' <summary>
  ''' Both values stay at 0, which is not a named ContentAlignment member, until assigned.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  Public Sub New(ByVal OldValue As System.Drawing.ContentAlignment, ByVal NewValue As System.Drawing.ContentAlignment)
    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As System.Drawing.ContentAlignment, _
                 ByVal NewValue As System.Drawing.ContentAlignment)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Single-value ContentAlignment variant. Value may be rewritten by a handler before the sender
''' reads it.
''' </summary>
<CLSCompliant(True)> _
Public Class ContentAlignmentEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngValue As System.Drawing.ContentAlignment

  ''' <summary>
  ''' A value
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property Value() As System.Drawing.ContentAlignment
    Get
      Return msngValue
    End Get
    Set(ByVal value As System.Drawing.ContentAlignment)
      msngValue = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Stores the alignment as Value with Cancel left False.
  ''' </summary>
  Public Sub New(ByVal NewValue As System.Drawing.ContentAlignment)
    Me.New()
    Me.Value = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As System.Drawing.ContentAlignment)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Holds the control before and after a change. Either reference may be Nothing, since no setter
''' checks.
''' </summary>
<CLSCompliant(True)> _
Public Class ControlChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngOldValue As Control
  Protected Friend msngNewValue As Control

  Public Property OldValue() As Control
    Get
      Return msngOldValue
    End Get
    Set(ByVal value As Control)
      msngOldValue = value
    End Set
  End Property

  ''' <summary>
  ''' The new value, which is the user or code request
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property NewValue() As Control
    Get
      Return msngNewValue
    End Get
    Set(ByVal value As Control)
      msngNewValue = value
    End Set
  End Property

  ''' <summary>
  ''' Both controls are Nothing and Cancel is False.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  Public Sub New(ByVal OldValue As Control, ByVal NewValue As Control)
    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Starting Cancel flag plus both controls, assigned after the base sets Cancel.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As Control, _
                 ByVal NewValue As Control)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' ControlCollection.Add raises BeforeAdded and AfterAdded with this class. Add reads Value back
''' after the first event, so a handler that assigns Value changes which control is added.
''' </summary>
<CLSCompliant(True)> _
Public Class ControlEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  ''' <summary>
  ''' Field behind Value. ControlCollection.Add sets Parent through it directly.
  ''' </summary>
  Protected Friend msngValue As Control

  ''' <summary>
  ''' A value
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property Value() As Control
    Get
      Return msngValue
    End Get
    Set(ByVal value As Control)
      msngValue = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' The argument named NewValue is stored as Value.
  ''' </summary>
  Public Sub New(ByVal NewValue As Control)
    Me.New()
    Me.Value = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Control)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Font counterpart of the change args. Either value may be Nothing, since no setter checks.
''' </summary>
<CLSCompliant(True)> _
Public Class FontChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngOldValue As System.Drawing.Font
  Protected Friend msngNewValue As System.Drawing.Font

  Public Property OldValue() As System.Drawing.Font
    Get
      Return msngOldValue
    End Get
    Set(ByVal value As System.Drawing.Font)
      msngOldValue = value
    End Set
  End Property

  ''' <summary>
  ''' The new value, which is the user or code request
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property NewValue() As System.Drawing.Font
    Get
      Return msngNewValue
    End Get
    Set(ByVal value As System.Drawing.Font)
      msngNewValue = value
    End Set
  End Property

  ''' <summary>
  ''' Both fonts are Nothing and Cancel is False.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  Public Sub New(ByVal OldValue As System.Drawing.Font, ByVal NewValue As System.Drawing.Font)
    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As System.Drawing.Font, _
                 ByVal NewValue As System.Drawing.Font)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Single-value Font variant, built and chained like the others.
''' </summary>
<CLSCompliant(True)> _
Public Class FontEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngValue As System.Drawing.Font

  ''' <summary>
  ''' A value
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property Value() As System.Drawing.Font
    Get
      Return msngValue
    End Get
    Set(ByVal value As System.Drawing.Font)
      msngValue = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Stores the font as Value with Cancel left False.
  ''' </summary>
  Public Sub New(ByVal NewValue As System.Drawing.Font)
    Me.New()
    Me.Value = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As System.Drawing.Font)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
#End Region
End Class
#End Region

#Region "CLS"
''' <summary>
''' Used by the ControlCollection Item setter. BeforeChange gets the old control, the new control
''' and the index, and afterwards the setter reads Cancel and NewValue but not Index.
''' </summary>
<CLSCompliant(True)> _
Public Class IndexControlChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  Protected Friend msngOldValue As Control
  Protected Friend msngNewValue As Control
  ''' <summary>
  ''' Position of the changed slot in the collection.
  ''' </summary>
  Protected Friend mintIndex As Integer

  Public Property OldValue() As Control
    Get
      Return msngOldValue
    End Get
    Set(ByVal value As Control)
      msngOldValue = value
    End Set
  End Property

  Public Property Index() As Integer
    Get
      Return mintIndex
    End Get
    Set(ByVal value As Integer)
      mintIndex = value
    End Set
  End Property

  ''' <summary>
  ''' The new value, which is the user or code request
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property NewValue() As Control
    Get
      Return msngNewValue
    End Get
    Set(ByVal value As Control)
      msngNewValue = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  Public Sub New(ByVal OldValue As Control, ByVal NewValue As Control)
    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As Control, _
                 ByVal NewValue As Control)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Sets only the index, leaving both controls Nothing.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)

    MyBase.New(Cancel)

    mintIndex = Index
  End Sub

  ''' <summary>
  ''' The form the Item setter builds: old control, requested control and slot index, with Cancel
  ''' False.
  ''' </summary>
  Public Sub New(ByVal OldValue As Control, _
                 ByVal NewValue As Control, _
                 ByVal Index As Integer)

    Me.New()

    Me.OldValue = OldValue
    Me.NewValue = NewValue
    mintIndex = Index
  End Sub
  ''' <summary>
  ''' Full form with a starting Cancel flag, assigned after the base sets Cancel.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, _
                 ByVal OldValue As Control, _
                 ByVal NewValue As Control, _
                 ByVal Index As Integer)

    Me.New(Cancel)

    Me.OldValue = OldValue
    Me.NewValue = NewValue
    mintIndex = Index
  End Sub
#End Region
End Class
#End Region

#Region "Non-CLS"
''' <summary>
''' Has no CLSCompliant attribute, unlike the classes above. Insert reads Value and Index after
''' BeforeInsert. Remove reads only Value. RemoveAt reads neither and checks only Cancel.
''' </summary>
Public Class IndexControlEventArgs
  Inherits System.ComponentModel.CancelEventArgs

#Region "Fields, Properties and Events"
  ''' <summary>
  ''' Backing field for Value, holding a Control despite its prefix.
  ''' </summary>
  Protected Friend mstrValue As Control
  Protected Friend mintIndex As Integer

  ''' <summary>
  ''' A value
  ''' </summary>
  ''' <value>Set to signal a value change</value>
  ''' <returns>The value provided</returns>
  ''' <remarks>CancelEventArgs</remarks>
  Public Property Value() As Control
    Get
      Return mstrValue
    End Get
    Set(ByVal value As Control)
      mstrValue = value
    End Set
  End Property

  Public Property Index() As Integer
    Get
      Return mintIndex
    End Get
    Set(ByVal value As Integer)
      mintIndex = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  Public Sub New(ByVal NewValue As Control)
    Me.New()
    Me.Value = NewValue
  End Sub

  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Control)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub

  ''' <summary>
  ''' Sets only the index, leaving Value Nothing.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)

    MyBase.New(Cancel)

    mintIndex = Index
  End Sub

  ''' <summary>
  ''' Form ControlCollection builds for insert and remove events: the control plus its list index.
  ''' </summary>
  Public Sub New(ByVal NewValue As Control, ByVal Index As Integer)
    Me.New()

    Me.Value = NewValue
    mintIndex = Index
  End Sub
  ''' <summary>
  ''' Starting Cancel flag, control and index, assigned after the base sets Cancel.
  ''' </summary>
  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Control, ByVal Index As Integer)
    Me.New(Cancel)

    Me.Value = NewValue
    mintIndex = Index
  End Sub
#End Region
End Class
#End Region

#Region "Non-CLS"
''' <summary>
''' Adds an ID to the Windows Forms key arguments. The key data goes to the base unchanged, and only
''' the ID setter raises events.
''' </summary>
Public Class KeyEventArgs
  Inherits System.Windows.Forms.KeyEventArgs

#Region "Fields, Properties and Events"
  'ID
  Public Event BeforeIDChange(ByVal sender As Object, ByVal e As CommonEventArgs.StringChangeEventArgs)
  Public Event AfterIDChange(ByVal sender As Object, ByVal e As CommonEventArgs.StringEventArgs)
  ''' <summary>
  ''' Backing field. Constructors assign it without raising events.
  ''' </summary>
  Protected Friend mstrID As String = String.Empty
  Public Property ID() As String
    Get
      Return mstrID
    End Get
    Set(ByVal value As String)
      ' Packs the current and requested ID into change args and lets handlers cancel or rewrite
      ' NewValue. Exceptions from handlers are swallowed.
      Dim objE As New CommonEventArgs.StringChangeEventArgs(mstrID, value)
      Try : RaiseEvent BeforeIDChange(Me, objE) : Catch : End Try
      'Don't continue if programmatically canceled
      If objE.Cancel Then
        objE = Nothing
        Exit Property
      End If
      ' Stores the value from the args, not the setter's argument. For example, with ID "a",
      ' setting "b" while a handler sets NewValue to "c" stores "c".
      mstrID = objE.NewValue
      objE = Nothing
      ' Raised only after the store, with the stored ID, so a canceled set raises no After event.
      Try : RaiseEvent AfterIDChange(Me, New CommonEventArgs.StringEventArgs(mstrID)) : Catch : End Try
    End Set
  End Property

#End Region

#Region "Overrides"
#End Region

#Region "Properties"
#End Region

#Region "Methods"
#End Region

#Region "Construction and Destruction"
  ''' <summary>
  ''' ID keeps its initial field value.
  ''' </summary>
  Public Sub New(ByVal keydata As System.Windows.Forms.Keys)
    MyBase.New(keydata)
  End Sub

  ''' <summary>
  ''' Assigns the field directly, so no ID events fire during construction.
  ''' </summary>
  Public Sub New(ByVal ID As String, ByVal keydata As System.Windows.Forms.Keys)
    MyBase.New(keydata)

    mstrID = ID
  End Sub
#End Region
End Class
#End Region
