' Partial definition of a Windows Forms dialog for a three-way valve junction, implementing the
' shared junction-form and transient-form interfaces. The constructor builds the designer controls
' and then runs a bind start/end pair on each of eight event combo boxes. Dispose releases the
' component container only on the managed path and always hands off to the base Form. The rest of
' this part declares the form's controls as public WithEvents fields, so event handlers can attach
' through Handles clauses and other code can reach the controls directly.
Option Strict Off
Option Explicit On

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements Junction_Mod.iCommonJunctionForm, Junction_Mod.iCommonJunctionTransientform

    ''' <summary>
    ''' Both flags begin False for each new form instance; nothing in this part sets them.
    ''' </summary>
    Private AFTComboBoxesInitialized As Boolean = False
    Private AFTListBoxesInitialized As Boolean = False
    ''' <summary>
    ''' The field initializer runs before the constructor body, so this holds the global
    ''' ModelSavedFlag value as it was when the form was constructed, not when it closes.
    ''' </summary>
    Public ModelSavedStateAfterClose As GlobalDeclarations.ModelSaveFlagEnum = GlobalDeclarations.ModelSavedFlag

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()

        'set up data bindings
        Me.CMB_EventFirstObject_FirstEvent.BindStart()
        ' Each of the eight event combo boxes gets BindStart followed immediately by BindEnd, all
        ' after InitializeComponent. Keep each pair together and in this order when adding or
        ' removing a box.
        Me.CMB_EventFirstObject_FirstEvent.BindEnd()
        Me.CMB_EventFirstLocation_FirstEvent.BindStart()
        Me.CMB_EventFirstLocation_FirstEvent.BindEnd()
        Me.CMB_EventSecondObject_FirstEvent.BindStart()
        Me.CMB_EventSecondObject_FirstEvent.BindEnd()
        Me.CMB_EventSecondLocation_FirstEvent.BindStart()
        Me.CMB_EventSecondLocation_FirstEvent.BindEnd()
        Me.CMB_EventFirstObject_SecondEvent.BindStart()
        Me.CMB_EventFirstObject_SecondEvent.BindEnd()
        Me.CMB_EventFirstLocation_SecondEvent.BindStart()
        Me.CMB_EventFirstLocation_SecondEvent.BindEnd()
        Me.CMB_EventSecondObject_SecondEvent.BindStart()
        Me.CMB_EventSecondObject_SecondEvent.BindEnd()
        Me.CMB_EventSecondLocation_SecondEvent.BindStart()
        Me.CMB_EventSecondLocation_SecondEvent.BindEnd()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True when called through Dispose() and False from the finalizer, so hv and
        ' the component container are handled only on the managed path.
        If Disposing Then
            If Not hv Then
                hv = True
            End If
            ' The container can be Nothing, so it is checked before Dispose is called on it.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs on both the managed and finalizer paths so the base Form always releases its own
        ' resources.
        MyBase.Dispose(Disposing)
    End Sub

    Public WithEvents TXT_Elevation As System.Windows.Forms.TextBox

    Public WithEvents CMB_ElevationUnits As AFTUnitComboBox

    Public WithEvents FRM_Elevation As System.Windows.Forms.GroupBox

    Public WithEvents TXT_JctNumber As System.Windows.Forms.TextBox

    Public WithEvents BTN_OK As System.Windows.Forms.Button

    Public WithEvents CMB_SameAs As AFTComboBox

    Public WithEvents BTN_Jump As System.Windows.Forms.Button

    Public WithEvents CMB_Name As AFTComboBox

    Public WithEvents BTN_Cancel As System.Windows.Forms.Button

    Public WithEvents BTN_Help As System.Windows.Forms.Button

    Public WithEvents CMB_CustomList As AFTComboBox

    Public WithEvents CMB_PctOpen As AFTComboBox

    Public WithEvents CMB_Pipes_Combined As AFTComboBox

    Public WithEvents CMB_Pipes_Split2 As AFTComboBox

    Public WithEvents CMB_Pipes_Split1 As AFTComboBox

    Public WithEvents TXT_Loss2 As System.Windows.Forms.TextBox

    Public WithEvents BTN_ShowCVOpenPctGraph As System.Windows.Forms.Button

    Public WithEvents CMB_FlowAreaUnits As AFTUnitComboBox

    Public WithEvents TXT_CheckOpenPct As System.Windows.Forms.TextBox

    ''' <summary>
    ''' A C1FlexGrid control in its Classic mode, typed here through that library's Classic
    ''' namespace.
    ''' </summary>
    Public WithEvents GRD_PctOpen As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

    Public WithEvents LBL_OpenPctOptionalData As System.Windows.Forms.Label

    Public WithEvents LBL_FlowAreaUnits As System.Windows.Forms.Label

    Public WithEvents FRM_OpenPct As System.Windows.Forms.GroupBox

    Public WithEvents TXT_Loss1 As System.Windows.Forms.TextBox

    Public WithEvents LBL_PctOpenUnits As System.Windows.Forms.Label

    Public WithEvents LBL_SplitPipe2Header As System.Windows.Forms.Label

    Public WithEvents LBL_SplitPipe1Header As System.Windows.Forms.Label

    Public WithEvents LBL_CombinedPipeHeader As System.Windows.Forms.Label

    Public WithEvents LBL_Loss2 As System.Windows.Forms.Label

    Public WithEvents LBL_PctOpen As System.Windows.Forms.Label

    Public WithEvents LBL_Loss1 As System.Windows.Forms.Label

    Public WithEvents _FRM_TabFolder_0 As System.Windows.Forms.Panel

    Public WithEvents TAB_LossModel As AFTTabPage

    Public WithEvents OPT_ApplyTransient_None As System.Windows.Forms.RadioButton

    Public WithEvents OPT_ApplyTransient_Ignore As System.Windows.Forms.RadioButton

    Public WithEvents FRM_ApplyTransient As System.Windows.Forms.GroupBox

    Public WithEvents OPT_StartTransient_DualCyclic As System.Windows.Forms.RadioButton

    Public WithEvents OPT_StartTransient_Time As System.Windows.Forms.RadioButton

    Public WithEvents OPT_StartTransient_Single As System.Windows.Forms.RadioButton

    Public WithEvents OPT_StartTransient_DualSequential As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' The _FirstEvent controls mirror a _SecondEvent set, and the constructor binds the object and
    ''' location boxes of both sets. When adding a box, give it the same suffix pattern and a
    ''' matching bind pair.
    ''' </summary>
    Public WithEvents CMB_EventParameter_FirstEvent As AFTComboBox

    Public WithEvents CMB_EventValueUnits_FirstEvent As AFTUnitComboBox

    Public WithEvents TXT_EventValue_FirstEvent As System.Windows.Forms.TextBox

    Public WithEvents CMB_EventFirstLocation_FirstEvent As AFTComboBox

    Public WithEvents CMB_EventFirstObject_FirstEvent As AFTComboBox

End Class
