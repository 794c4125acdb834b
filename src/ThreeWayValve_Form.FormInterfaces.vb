' Exposes the three-way valve form's controls and navigation state through the two junction form
' interfaces, so shared junction code can fill, read and wire up this form without knowing its
' concrete type. Most members pass straight through: the index and usage properties read and write
' the form's own fields, and the control properties hand back the form's live controls. Where the
' form has no matching control, the property builds a new control that is not placed on the form,
' on every read; one member returns Nothing instead. Members of both interfaces that map to the
' same control share that control's state, so a change made through one interface is visible
' through the other.
Imports Header
Imports Numerical

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements iCommonJunctionForm
    Implements iCommonJunctionTransientform

    ''' <summary>
    ''' Declared WithEvents so that methods with Handles clauses bind to these controls' events
    ''' whenever a control is assigned to the field.
    ''' </summary>
    Public WithEvents OPT_Loss_CvConstant As System.Windows.Forms.RadioButton
    Public WithEvents OPT_Loss_KvConstant As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' These are public fields, so any code holding the form can replace a control; reassigning a
    ''' WithEvents field moves the Handles-bound handlers from the old control to the new one.
    ''' </summary>
    Public WithEvents _FRM_DesignAlerts As System.Windows.Forms.Panel
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents BTN_DAInvert As System.Windows.Forms.Button
    Public WithEvents BTN_DAAll As System.Windows.Forms.Button
    Public WithEvents BTN_DANone As System.Windows.Forms.Button
    Public WithEvents BTN_DAManager As System.Windows.Forms.Button
    Public WithEvents LST_DesignAlerts As AFTCheckedListBox

    ''' <summary>
    ''' Forwards to the form's own SetupFormBeforeLoad, so shared code can run that setup through
    ''' the interface without a reference typed to this form.
    ''' </summary>
    Sub cSetupFormBeforeLoad() Implements iCommonJunctionForm.cSetupFormBeforeLoad
        SetupFormBeforeLoad()
    End Sub
    ''' <summary>
    ''' Reads and writes JumpToPipeIndex directly with no range check, so any integer a caller
    ''' stores, negative values included, reaches the form unchanged.
    ''' </summary>
    Public Property cJumpToPipeIndex As Integer Implements iCommonJunctionForm.cJumpToPipeIndex
        Set(value As Integer)
            JumpToPipeIndex = value
        End Set
        Get
            Return JumpToPipeIndex
        End Get
    End Property
    ''' <summary>
    ''' This is the same direct pass-through as cJumpToPipeIndex, here for JumpToJctIndex, with no
    ''' validation on either side.
    ''' </summary>
    Public Property cJumpToJctIndex As Integer Implements iCommonJunctionForm.cJumpToJctIndex
        Set(value As Integer)
            JumpToJctIndex = value
        End Set
        Get
            Return JumpToJctIndex
        End Get
    End Property
    ''' <summary>
    ''' Returns the form's own combo box instance, so items, selection and handlers that a caller
    ''' sets act on the live control.
    ''' </summary>
    Public ReadOnly Property cCMB_CustomList As AFTComboBox Implements iCommonJunctionForm.cCMB_CustomList
        Get
            Return CMB_CustomList
        End Get
    End Property
    Public ReadOnly Property cCMB_Name As AFTComboBox Implements iCommonJunctionForm.cCMB_Name
        Get
            Return CMB_Name
        End Get
    End Property
    ''' <summary>
    ''' Shared code and the form see a single CurrentJctIndex value, because both the setter and the
    ''' getter go straight to the field.
    ''' </summary>
    Public Property cCurrentJctIndex As Integer Implements iCommonJunctionForm.cCurrentJctIndex
        Set(value As Integer)
            CurrentJctIndex = value
        End Set
        Get
            Return CurrentJctIndex
        End Get
    End Property
    ''' <summary>
    ''' The value is stored as given; a VB enum setter does not check it against the defined
    ''' members, so a cast integer outside specwinUsageEnum passes through.
    ''' </summary>
    Public Property cFormUsage As GlobalDeclarations.specwinUsageEnum Implements iCommonJunctionForm.cFormUsage
        Set(value As GlobalDeclarations.specwinUsageEnum)
            FormUsage = value
        End Set
        Get
            Return FormUsage
        End Get
    End Property
    ''' <summary>
    ''' The setter discards its value and the getter ignores any earlier set. A caller that writes a
    ''' file name and reads it back gets the fixed return below, not its own value.
    ''' </summary>
    Public Property cRawDataFileName As String Implements iCommonJunctionForm.cRawDataFileName
        Set(value As String)
        End Set
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Returns the live junction number text box, so text written through the interface appears on
    ''' the form at once.
    ''' </summary>
    Public ReadOnly Property cTXT_JctNumber As TextBox Implements iCommonJunctionForm.cTXT_JctNumber
        Get
            Return TXT_JctNumber
        End Get
    End Property
    Public ReadOnly Property cCHK_DefaultIconSize As CheckBox Implements iCommonJunctionForm.cCHK_DefaultIconSize
        Get
            Return CHK_DefaultIconSize
        End Get
    End Property
    Public ReadOnly Property cCHK_DisplayName As CheckBox Implements iCommonJunctionForm.cCHK_DisplayName
        Get
            Return CHK_DisplayName
        End Get
    End Property
    Public ReadOnly Property cCHK_DisplayNumber As CheckBox Implements iCommonJunctionForm.cCHK_DisplayNumber
        Get
            Return CHK_DisplayNumber
        End Get
    End Property
    ''' <summary>
    ''' Creates a new CheckBox on every read, not added to any container. A Checked value set by a
    ''' caller is not kept, and two reads return two different objects.
    ''' </summary>
    Public ReadOnly Property cCHK_ElevationSame As CheckBox Implements iCommonJunctionForm.cCHK_ElevationSame
        Get
            Return New CheckBox
        End Get
    End Property
    Public ReadOnly Property cCMB_ElevationUnits As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_ElevationUnits
        Get
            Return CMB_ElevationUnits
        End Get
    End Property
    Public ReadOnly Property cCMB_IconSize As AFTComboBox Implements iCommonJunctionForm.cCMB_IconSize
        Get
            Return CMB_IconSize
        End Get
    End Property
    Public ReadOnly Property cCMB_InitialPressureUnits As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_InitialPressureUnits
        Get
            Return CMB_InitialPressureUnits
        End Get
    End Property
    Public ReadOnly Property cCMB_InitialTemperatureUnits As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_InitialTemperatureUnits
        Get
            Return CMB_InitialTemperatureUnits
        End Get
    End Property
    ''' <summary>
    ''' Exposes FormJctObj typed as JunctionCommon, so shared code can read and write the junction's
    ''' common data without a valve-specific type.
    ''' </summary>
    Public ReadOnly Property cFormJCTObj As JunctionCommon Implements iCommonJunctionForm.cFormJCTObj
        Get
            Return FormJctObj
        End Get
    End Property
    Public ReadOnly Property cFRM_Icon As GroupBox Implements iCommonJunctionForm.cFRM_Icon
        Get
            Return FRM_Icon
        End Get
    End Property
    Public ReadOnly Property cIMG_Icon As PictureBox Implements iCommonJunctionForm.cIMG_Icon
        Get
            Return IMG_Icon
        End Get
    End Property
    Public ReadOnly Property cLBL_IconSize As Label Implements iCommonJunctionForm.cLBL_IconSize
        Get
            Return LBL_IconSize
        End Get
    End Property
    Public ReadOnly Property cLBL_InitialTemperature As Label Implements iCommonJunctionForm.cLBL_InitialTemperature
        Get
            Return LBL_InitialTemperature
        End Get
    End Property
    ''' <summary>
    ''' Shared code receives TAB_Notes under this member, so anything it does to cTab_Specs happens
    ''' on the notes tab page.
    ''' </summary>
    Public ReadOnly Property cTab_Specs As AFTTabPage Implements iCommonJunctionForm.cTab_Specs
        Get
            Return TAB_Notes
        End Get
    End Property
    Public ReadOnly Property cTXT_DesignFactorJct As TextBox Implements iCommonJunctionForm.cTXT_DesignFactorJct
        Get
            Return TXT_DesignFactorJct
        End Get
    End Property
    Public ReadOnly Property cTXT_Elevation As TextBox Implements iCommonJunctionForm.cTXT_Elevation
        Get
            Return TXT_Elevation
        End Get
    End Property
    ''' <summary>
    ''' Like cCHK_ElevationSame, this builds a fresh TextBox per read that is not on the form. Text
    ''' written through one read cannot be read back through the next.
    ''' </summary>
    Public ReadOnly Property cTXT_ElevationOut As TextBox Implements iCommonJunctionForm.cTXT_ElevationOut
        Get
            Return New TextBox
        End Get
    End Property
    Public ReadOnly Property cTXT_InitialPressure As TextBox Implements iCommonJunctionForm.cTXT_InitialPressure
        Get
            Return TXT_InitialPressure
        End Get
    End Property
    Public ReadOnly Property cTXT_InitialTemperature As TextBox Implements iCommonJunctionForm.cTXT_InitialTemperature
        Get
            Return TXT_InitialTemperature
        End Get
    End Property
    Public ReadOnly Property cTXT_Notes As TextBox Implements iCommonJunctionForm.cTXT_Notes
        Get
            Return TXT_Notes
        End Get
    End Property
    ''' <summary>
    ''' Both initial pressure options are the form's real radio buttons. When they share a
    ''' container, checking one through the interface unchecks the other, as WinForms radio buttons
    ''' do.
    ''' </summary>
    Public ReadOnly Property cOPT_InitialPressureHead As RadioButton Implements iCommonJunctionForm.cOPT_InitialPressureHead
        Get
            Return OPT_InitialPressure_Head
        End Get
    End Property
    Public ReadOnly Property cOPT_InitialPressurePressure As RadioButton Implements iCommonJunctionForm.cOPT_InitialPressurePressure
        Get
            Return OPT_InitialPressure_Pressure
        End Get
    End Property
    ''' <summary>
    ''' cOPT_ApplyTransientIgnore and cOPT_ApplyTransientNone return the same controls as
    ''' cOPT_ApplyTransient_Ignore and cOPT_ApplyTransient_None of the transient interface, so
    ''' either interface can set or read the choice.
    ''' </summary>
    Public ReadOnly Property cOPT_ApplyTransientIgnore As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientIgnore
        Get
            Return OPT_ApplyTransient_Ignore
        End Get
    End Property
    Public ReadOnly Property cOPT_ApplyTransientNone As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientNone
        Get
            Return OPT_ApplyTransient_None
        End Get
    End Property
    ''' <summary>
    ''' A new RadioButton is built on each read and is never shown, so setting Checked here has no
    ''' effect on the form and is not kept.
    ''' </summary>
    Public ReadOnly Property cOPT_ApplyTransientInfinitePipe As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientInfinitePipe
        Get
            Return New RadioButton
        End Get
    End Property
    ''' <summary>
    ''' Each special condition option below Alt3 is a separate new RadioButton with no parent
    ''' container. They are not grouped, so checking one does not clear another, and nothing
    ''' persists between reads.
    ''' </summary>
    Public ReadOnly Property cOPT_SpecialCondition_None As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_None
        Get
            Return New RadioButton
        End Get
    End Property
    Public ReadOnly Property cOPT_SpecialCondition_Alt1 As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt1
        Get
            Return New RadioButton
        End Get
    End Property
    Public ReadOnly Property cOPT_SpecialCondition_Alt2 As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt2
        Get
            Return New RadioButton
        End Get
    End Property
    ''' <summary>
    ''' Unlike its siblings, this member returns Nothing, so a caller must test for Nothing before
    ''' touching the result or it will throw a NullReferenceException.
    ''' </summary>
    Public ReadOnly Property cOPT_SpecialCondition_Alt3 As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt3
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' All of the base area members return freshly built controls that are not on the form. Item
    ''' lists, unit selections and text set through them are dropped after the call.
    ''' </summary>
    Public ReadOnly Property cCMB_BaseAreaType As AFTComboBox Implements iCommonJunctionForm.cCMB_BaseAreaType
        Get
            Return New AFTComboBox
        End Get
    End Property
    Public ReadOnly Property cTXT_UserBaseArea As TextBox Implements iCommonJunctionForm.cTXT_UserBaseArea
        Get
            Return New TextBox
        End Get
    End Property
    Public ReadOnly Property cCMB_UserBaseAreaUnits As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_UserBaseAreaUnits
        Get
            Return New AFTUnitComboBox
        End Get
    End Property
    Public ReadOnly Property cTXT_BaseArea As TextBox Implements iCommonJunctionForm.cTXT_BaseArea
        Get
            Return New TextBox
        End Get
    End Property
    ''' <summary>
    ''' The upstream and downstream connected pipe labels come back as new Label objects on each
    ''' read, so captions assigned to them are never displayed.
    ''' </summary>
    Public ReadOnly Property cLBL_ConnectedPipe_Upstream As Label Implements iCommonJunctionForm.cLBL_ConnectedPipe_Upstream
        Get
            Return New Label
        End Get
    End Property
    Public ReadOnly Property cLBL_ConnectedPipe_Downstream As Label Implements iCommonJunctionForm.cLBL_ConnectedPipe_Downstream
        Get
            Return New Label
        End Get
    End Property
    ''' <summary>
    ''' A new Button is returned each time, and it is not on the form, so the user can never click
    ''' it and Click handlers attached to it do not run from the screen.
    ''' </summary>
    Public ReadOnly Property cBTN_Constants As Button Implements iCommonJunctionForm.cBTN_Constants
        Get
            Return New Button
        End Get
    End Property
    ''' <summary>
    ''' The single loss text box and label of the common interface map to the form's first loss
    ''' controls, TXT_Loss1 and LBL_Loss1.
    ''' </summary>
    Public ReadOnly Property cTXT_Loss As TextBox Implements iCommonJunctionForm.cTXT_Loss
        Get
            Return TXT_Loss1
        End Get
    End Property
    Public ReadOnly Property cLBL_Loss As Label Implements iCommonJunctionForm.cLBL_Loss
        Get
            Return LBL_Loss1
        End Get
    End Property
    ''' <summary>
    ''' The transient model combo box is created fresh per read, so items added and a selection made
    ''' through it are not kept.
    ''' </summary>
    Public ReadOnly Property cCMB_TransientModel As AFTComboBox Implements iCommonJunctionTransientform.cCMB_TransientModel
        Get
            Return New AFTComboBox
        End Get
    End Property
    ''' <summary>
    ''' This returns the same radio button as cOPT_ApplyTransientNone of the common interface; the
    ''' two members cannot disagree.
    ''' </summary>
    Public ReadOnly Property cOPT_ApplyTransient_None As RadioButton Implements iCommonJunctionTransientform.cOPT_ApplyTransient_None
        Get
            Return OPT_ApplyTransient_None
        End Get
    End Property
    Public ReadOnly Property cOPT_ApplyTransient_Ignore As RadioButton Implements iCommonJunctionTransientform.cOPT_ApplyTransient_Ignore
        Get
            Return OPT_ApplyTransient_Ignore
        End Get
    End Property
    ''' <summary>
    ''' A new RadioButton is returned per read, so a no-reflections choice made through this member
    ''' is not kept on the form.
    ''' </summary>
    Public ReadOnly Property cOPT_ApplyTransient_NoReflections As RadioButton Implements iCommonJunctionTransientform.cOPT_ApplyTransient_NoReflections
        Get
            Return New RadioButton
        End Get
    End Property
    ''' <summary>
    ''' The four start-transient options map to the form's real radio buttons, so the start mode a
    ''' caller checks shows on screen and can be read back.
    ''' </summary>
    Public ReadOnly Property cOPT_StartTransient_Time As RadioButton Implements iCommonJunctionTransientform.cOPT_StartTransient_Time
        Get
            Return OPT_StartTransient_Time
        End Get
    End Property
    Public ReadOnly Property cOPT_StartTransient_Single As RadioButton Implements iCommonJunctionTransientform.cOPT_StartTransient_Single
        Get
            Return OPT_StartTransient_Single
        End Get
    End Property
    Public ReadOnly Property cOPT_StartTransient_DualCyclic As RadioButton Implements iCommonJunctionTransientform.cOPT_StartTransient_DualCyclic
        Get
            Return OPT_StartTransient_DualCyclic
        End Get
    End Property
    Public ReadOnly Property cOPT_StartTransient_DualSequential As RadioButton Implements iCommonJunctionTransientform.cOPT_StartTransient_DualSequential
        Get
            Return OPT_StartTransient_DualSequential
        End Get
    End Property
    ''' <summary>
    ''' The first-event tab page and panel are the form's own, so shared code can show, hide or
    ''' enable the whole first-event group through them.
    ''' </summary>
    Public ReadOnly Property cTAB_Event_FirstEvent As AFTTabPage Implements iCommonJunctionTransientform.cTAB_Event_FirstEvent
        Get
            Return TAB_Event_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cFRM_EventTab_First As Panel Implements iCommonJunctionTransientform.cFRM_EventTab_First
        Get
            Return FRM_EventTab_FirstEvent
        End Get
    End Property
    ''' <summary>
    ''' The labels for the first event are live, so captions that shared code sets, for example to
    ''' match a chosen parameter, show on screen.
    ''' </summary>
    Public ReadOnly Property cLBL_EventParameter_FirstEvent As Label Implements iCommonJunctionTransientform.cLBL_EventParameter_FirstEvent
        Get
            Return LBL_EventParameter_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_Operator_FirstEvent As Label Implements iCommonJunctionTransientform.cLBL_Operator_FirstEvent
        Get
            Return LBL_Operator_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventValue_FirstEvent As Label Implements iCommonJunctionTransientform.cLBL_EventValue_FirstEvent
        Get
            Return LBL_EventValue_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventFirstObject_FirstEvent As Label Implements iCommonJunctionTransientform.cLBL_EventFirstObject_FirstEvent
        Get
            Return LBL_EventFirstObject_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventSecondObject_FirstEvent As Label Implements iCommonJunctionTransientform.cLBL_EventSecondObject_FirstEvent
        Get
            Return LBL_EventSecondObject_FirstEvent
        End Get
    End Property
    ''' <summary>
    ''' These are the first event's parameter, operator, value, units, object and location inputs.
    ''' The second-event group below mirrors this set member for member with its own controls.
    ''' </summary>
    Public ReadOnly Property cCMB_EventParameter_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventParameter_FirstEvent
        Get
            Return CMB_EventParameter_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventOperator_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventOperator_FirstEvent
        Get
            Return CMB_EventOperator_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cTXT_EventValue_FirstEvent As TextBox Implements iCommonJunctionTransientform.cTXT_EventValue_FirstEvent
        Get
            Return TXT_EventValue_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventValueUnits_FirstEvent As AFTUnitComboBox Implements iCommonJunctionTransientform.cCMB_EventValueUnits_FirstEvent
        Get
            Return CMB_EventValueUnits_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventFirstObject_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventFirstObject_FirstEvent
        Get
            Return CMB_EventFirstObject_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventFirstLocation_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventFirstLocation_FirstEvent
        Get
            Return CMB_EventFirstLocation_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventSecondObject_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventSecondObject_FirstEvent
        Get
            Return CMB_EventSecondObject_FirstEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventSecondLocation_FirstEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventSecondLocation_FirstEvent
        Get
            Return CMB_EventSecondLocation_FirstEvent
        End Get
    End Property
    ''' <summary>
    ''' The second-event tab page and panel are separate controls from the first event's, so each
    ''' event group can be shown or hidden on its own.
    ''' </summary>
    Public ReadOnly Property cTAB_Event_SecondEvent As AFTTabPage Implements iCommonJunctionTransientform.cTAB_Event_SecondEvent
        Get
            Return TAB_Event_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cFRM_EventTab_Second As Panel Implements iCommonJunctionTransientform.cFRM_EventTab_Second
        Get
            Return FRM_EventTab_SecondEvent
        End Get
    End Property
    ''' <summary>
    ''' The second-event labels mirror the first-event labels one for one and are likewise the
    ''' form's own.
    ''' </summary>
    Public ReadOnly Property cLBL_EventParameter_SecondEvent As Label Implements iCommonJunctionTransientform.cLBL_EventParameter_SecondEvent
        Get
            Return LBL_EventParameter_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_Operator_SecondEvent As Label Implements iCommonJunctionTransientform.cLBL_Operator_SecondEvent
        Get
            Return LBL_Operator_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventValue_SecondEvent As Label Implements iCommonJunctionTransientform.cLBL_EventValue_SecondEvent
        Get
            Return LBL_EventValue_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventFirstObject_SecondEvent As Label Implements iCommonJunctionTransientform.cLBL_EventFirstObject_SecondEvent
        Get
            Return LBL_EventFirstObject_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cLBL_EventSecondObject_SecondEvent As Label Implements iCommonJunctionTransientform.cLBL_EventSecondObject_SecondEvent
        Get
            Return LBL_EventSecondObject_SecondEvent
        End Get
    End Property
    ''' <summary>
    ''' The second-event inputs are the form's own controls, so entries made here are independent of
    ''' the first event's inputs.
    ''' </summary>
    Public ReadOnly Property cCMB_EventParameter_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventParameter_SecondEvent
        Get
            Return CMB_EventParameter_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventOperator_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventOperator_SecondEvent
        Get
            Return CMB_EventOperator_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cTXT_EventValue_SecondEvent As TextBox Implements iCommonJunctionTransientform.cTXT_EventValue_SecondEvent
        Get
            Return TXT_EventValue_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventValueUnits_SecondEvent As AFTUnitComboBox Implements iCommonJunctionTransientform.cCMB_EventValueUnits_SecondEvent
        Get
            Return CMB_EventValueUnits_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventFirstObject_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventFirstObject_SecondEvent
        Get
            Return CMB_EventFirstObject_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventFirstLocation_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventFirstLocation_SecondEvent
        Get
            Return CMB_EventFirstLocation_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventSecondObject_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventSecondObject_SecondEvent
        Get
            Return CMB_EventSecondObject_SecondEvent
        End Get
    End Property
    Public ReadOnly Property cCMB_EventSecondLocation_SecondEvent As AFTComboBox Implements iCommonJunctionTransientform.cCMB_EventSecondLocation_SecondEvent
        Get
            Return CMB_EventSecondLocation_SecondEvent
        End Get
    End Property
    ''' <summary>
    ''' Absolute and relative are the form's real radio buttons, so the caller's choice of how
    ''' transient data is read is kept on the form.
    ''' </summary>
    Public ReadOnly Property cOPT_AbsoluteTransient_Absolute As RadioButton Implements iCommonJunctionTransientform.cOPT_AbsoluteTransient_Absolute
        Get
            Return OPT_AbsoluteTransient_Absolute
        End Get
    End Property
    Public ReadOnly Property cOPT_AbsoluteTransient_Relative As RadioButton Implements iCommonJunctionTransientform.cOPT_AbsoluteTransient_Relative
        Get
            Return OPT_AbsoluteTransient_Relative
        End Get
    End Property
    ''' <summary>
    ''' The first transient data tab page and panel are returned so shared code can toggle and
    ''' arrange the first transient's data area.
    ''' </summary>
    Public ReadOnly Property cTAB_TransientData_FirstTransient As AFTTabPage Implements iCommonJunctionTransientform.cTAB_TransientData_FirstTransient
        Get
            Return TAB_TransientData_FirstTransient
        End Get
    End Property
    Public ReadOnly Property cFRM_TransientTab_FirstTransient As Panel Implements iCommonJunctionTransientform.cFRM_TransientTab_FirstTransient
        Get
            Return FRM_TransientTab_FirstTransient
        End Get
    End Property
    ''' <summary>
    ''' Returns the live C1FlexGridClassic, so the rows and cells a caller writes are the same grid
    ''' the user sees and edits.
    ''' </summary>
    Public ReadOnly Property cGRD_TransientData_FirstTransient As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic Implements iCommonJunctionTransientform.cGRD_TransientData_FirstTransient
        Get
            Return GRD_TransientData_FirstTransient
        End Get
    End Property
    ''' <summary>
    ''' The edit and graph buttons for the first transient are the form's own, so handlers that
    ''' shared code attaches run on user clicks.
    ''' </summary>
    Public ReadOnly Property cBTN_EditTransGrid_FirstTransient As Button Implements iCommonJunctionTransientform.cBTN_EditTransGrid_FirstTransient
        Get
            Return BTN_EditTransGrid_FirstTransient
        End Get
    End Property
    Public ReadOnly Property cBTN_ShowGraph_FirstTransient As Button Implements iCommonJunctionTransientform.cBTN_ShowGraph_FirstTransient
        Get
            Return BTN_ShowGraph_FirstTransient
        End Get
    End Property
    ''' <summary>
    ''' The repeat check box is live, so its Checked state read through this member reflects the
    ''' user's choice for the first transient.
    ''' </summary>
    Public ReadOnly Property cCHK_RepeatTransient_FirstTransient As CheckBox Implements iCommonJunctionTransientform.cCHK_RepeatTransient_FirstTransient
        Get
            Return CHK_RepeatTransient_FirstTransient
        End Get
    End Property
    ''' <summary>
    ''' The second transient tab, panel, grid, buttons and repeat box below mirror the first
    ''' transient members, each returning a distinct control of the form.
    ''' </summary>
    Public ReadOnly Property cTAB_TransientData_SecondTransient As AFTTabPage Implements iCommonJunctionTransientform.cTAB_TransientData_SecondTransient
        Get
            Return TAB_TransientData_SecondTransient
        End Get
    End Property
    Public ReadOnly Property cFRM_TransientTab_SecondTransient As Panel Implements iCommonJunctionTransientform.cFRM_TransientTab_SecondTransient
        Get
            Return FRM_TransientTab_SecondTransient
        End Get
    End Property
    ''' <summary>
    ''' This is a separate grid from the first transient's, so data written here does not touch the
    ''' first transient's table.
    ''' </summary>
    Public ReadOnly Property cGRD_TransientData_SecondTransient As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic Implements iCommonJunctionTransientform.cGRD_TransientData_SecondTransient
        Get
            Return GRD_TransientData_SecondTransient
        End Get
    End Property
    Public ReadOnly Property cBTN_EditTransGrid_SecondTransient As Button Implements iCommonJunctionTransientform.cBTN_EditTransGrid_SecondTransient
        Get
            Return BTN_EditTransGrid_SecondTransient
        End Get
    End Property
    Public ReadOnly Property cBTN_ShowGraph_SecondTransient As Button Implements iCommonJunctionTransientform.cBTN_ShowGraph_SecondTransient
        Get
            Return BTN_ShowGraph_SecondTransient
        End Get
    End Property
    Public ReadOnly Property cCHK_RepeatTransient_SecondTransient As CheckBox Implements iCommonJunctionTransientform.cCHK_RepeatTransient_SecondTransient
        Get
            Return CHK_RepeatTransient_SecondTransient
        End Get
    End Property
    ''' <summary>
    ''' The failure absolute and relative options come back as two separate new radio buttons on
    ''' each read. Checking one does not clear the other, and neither choice is kept.
    ''' </summary>
    Public ReadOnly Property cOPT_AbsoluteTransientFailure_Absolute As RadioButton Implements iCommonJunctionTransientform.cOPT_AbsoluteTransientFailure_Absolute
        Get
            Return New RadioButton
        End Get
    End Property
    Public ReadOnly Property cOPT_AbsoluteTransientFailure_Relative As RadioButton Implements iCommonJunctionTransientform.cOPT_AbsoluteTransientFailure_Relative
        Get
            Return New RadioButton
        End Get
    End Property

End Class
