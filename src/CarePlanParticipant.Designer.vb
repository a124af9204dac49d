<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CarePlanParticipant
    Inherits TALMEBEX.ClinicServicesDataModule.BaseClass_ParticipantHeader_Navigator_Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.bsCarePlan = New System.Windows.Forms.BindingSource(Me.components)
        Me.CParticipantCarePlanListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.grpLinks = New System.Windows.Forms.GroupBox
        Me.llbCopyGoals = New System.Windows.Forms.LinkLabel
        Me.lblBFPC = New System.Windows.Forms.Label
        Me.lblStaffMember = New System.Windows.Forms.Label
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.chkExpandHistory = New System.Windows.Forms.CheckBox
        Me.lblStaffMemberData = New System.Windows.Forms.Label
        Me.hpHelp = New System.Windows.Forms.HelpProvider
        Me.cpcareplaneditor = New TALMEBEX.Infrastructure.Control.CarePlanEditorParticipant
        Me.pnlView = New System.Windows.Forms.Panel
        Me.lblCertCategoryData = New System.Windows.Forms.Label
        Me.lblCertCategory = New System.Windows.Forms.Label
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.bsCarePlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CParticipantCarePlanListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLinks.SuspendLayout()
        Me.pnlView.SuspendLayout()
        Me.SuspendLayout()
        '
        'ttpLabels
        '
        Me.ttpLabels.SetToolTip(Me.lblFMInd, "Farmers' Market Eligible")
        Me.ttpLabels.SetToolTip(Me.lblFosterInd, "Foster Child")
        Me.ttpLabels.SetToolTip(Me.lblHighRiskInd, "High Risk")
        Me.ttpLabels.SetToolTip(Me.lblSpecialNeedsInd, "Special Needs")
        Me.ttpLabels.SetToolTip(Me.lblInterpreterInd, "Interpreter Needed")
        Me.ttpLabels.SetToolTip(Me.lblMiscarriageInd, "Miscarriage")
        '
        'baseNavigatorUserControl
        '
        Me.baseNavigatorUserControl.BindingSource = Me.CParticipantCarePlanListBindingSource
        Me.baseNavigatorUserControl.NavigatorAddIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorAddIsUsed = True
        Me.baseNavigatorUserControl.NavigatorDeleteIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorDeleteIsUsed = True
        Me.baseNavigatorUserControl.NavigatorEditIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorEditIsUsed = True
        Me.baseNavigatorUserControl.NavigatorLabelText = "Record Date"
        '
        'lblModifiedDate
        '
        Me.lblmodifiedDate.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.CParticipantCarePlanListBindingSource, "LocalModifiedDate", True))
        '
        'lblModifiedUser
        '
        Me.lblModifiedUser.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.CParticipantCarePlanListBindingSource, "ModifiedUserName", True))
        '
        'bsCarePlan
        '
        Me.bsCarePlan.AllowNew = True
        Me.bsCarePlan.DataSource = Me.CParticipantCarePlanListBindingSource
        '
        'CParticipantCarePlanListBindingSource
        '
        Me.CParticipantCarePlanListBindingSource.AllowNew = False
        Me.CParticipantCarePlanListBindingSource.DataMember = "cParticipantCarePlanList"
        Me.CParticipantCarePlanListBindingSource.DataSource = Me.bsParticipant
        '
        'grpLinks
        '
        Me.grpLinks.Controls.Add(Me.llbCopyGoals)
        Me.grpLinks.Location = New System.Drawing.Point(12, 199)
        Me.grpLinks.Name = "grpLinks"
        Me.grpLinks.Size = New System.Drawing.Size(79, 58)
        Me.grpLinks.TabIndex = 12
        Me.grpLinks.TabStop = False
        Me.grpLinks.Text = "Links"
        '
        'llbCopyGoals
        '
        Me.llbCopyGoals.AutoSize = True
        Me.llbCopyGoals.Location = New System.Drawing.Point(9, 20)
        Me.llbCopyGoals.Name = "llbCopyGoals"
        Me.llbCopyGoals.Size = New System.Drawing.Size(61, 13)
        Me.llbCopyGoals.TabIndex = 3
        Me.llbCopyGoals.TabStop = True
        Me.llbCopyGoals.Text = "Copy Goals"
        Me.llbCopyGoals.UseMnemonic = False
        '
        'lblBFPC
        '
        Me.lblBFPC.AutoEllipsis = True
        Me.lblBFPC.Location = New System.Drawing.Point(199, 161)
        Me.lblBFPC.MinimumSize = New System.Drawing.Size(200, 8)
        Me.lblBFPC.Name = "lblBFPC"
        Me.lblBFPC.Size = New System.Drawing.Size(275, 13)
        Me.lblBFPC.TabIndex = 8
        Me.lblBFPC.UseMnemonic = False
        '
        'lblStaffMember
        '
        Me.lblStaffMember.AutoSize = True
        Me.lblStaffMember.Location = New System.Drawing.Point(121, 139)
        Me.lblStaffMember.Name = "lblStaffMember"
        Me.lblStaffMember.Size = New System.Drawing.Size(76, 13)
        Me.lblStaffMember.TabIndex = 4
        Me.lblStaffMember.Text = "Staff Member:"
        Me.lblStaffMember.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblStaffMember.UseMnemonic = False
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(12, 138)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(75, 23)
        Me.btnPrint.TabIndex = 1
        Me.btnPrint.Text = "&Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(12, 167)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdate.TabIndex = 417
        Me.btnUpdate.Text = "&Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'chkExpandHistory
        '
        Me.chkExpandHistory.AutoSize = True
        Me.chkExpandHistory.Location = New System.Drawing.Point(668, 136)
        Me.chkExpandHistory.Name = "chkExpandHistory"
        Me.chkExpandHistory.Size = New System.Drawing.Size(113, 17)
        Me.chkExpandHistory.TabIndex = 2
        Me.chkExpandHistory.Text = "Expand All History"
        Me.chkExpandHistory.UseVisualStyleBackColor = True
        '
        'lblStaffMemberData
        '
        Me.lblStaffMemberData.Location = New System.Drawing.Point(198, 139)
        Me.lblStaffMemberData.Name = "lblStaffMemberData"
        Me.lblStaffMemberData.Size = New System.Drawing.Size(250, 13)
        Me.lblStaffMemberData.TabIndex = 5
        Me.lblStaffMemberData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStaffMemberData.UseMnemonic = False
        '
        'hpHelp
        '
        Me.hpHelp.HelpNamespace = "TALMEBEX_Help.chm"
        '
        'cpcareplaneditor
        '
        Me.cpcareplaneditor.AutoSize = True
        Me.cpcareplaneditor.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cpcareplaneditor.Location = New System.Drawing.Point(3, 4)
        Me.cpcareplaneditor.Name = "cpcareplaneditor"
        Me.cpcareplaneditor.Size = New System.Drawing.Size(673, 782)
        Me.cpcareplaneditor.TabIndex = 0
        '
        'pnlView
        '
        Me.pnlView.AutoScroll = True
        Me.pnlView.Controls.Add(Me.cpcareplaneditor)
        Me.pnlView.Location = New System.Drawing.Point(97, 182)
        Me.pnlView.Name = "pnlView"
        Me.pnlView.Size = New System.Drawing.Size(696, 276)
        Me.pnlView.TabIndex = 402
        '
        'lblCertCategoryData
        '
        Me.lblCertCategoryData.Location = New System.Drawing.Point(594, 161)
        Me.lblCertCategoryData.Name = "lblCertCategoryData"
        Me.lblCertCategoryData.Size = New System.Drawing.Size(103, 14)
        Me.lblCertCategoryData.TabIndex = 416
        Me.lblCertCategoryData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCertCategoryData.UseMnemonic = False
        '
        'lblCertCategory
        '
        Me.lblCertCategory.AutoSize = True
        Me.lblCertCategory.Location = New System.Drawing.Point(480, 162)
        Me.lblCertCategory.Name = "lblCertCategory"
        Me.lblCertCategory.Size = New System.Drawing.Size(117, 13)
        Me.lblCertCategory.TabIndex = 415
        Me.lblCertCategory.Text = "Certification Category:"
        Me.lblCertCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCertCategory.UseMnemonic = False
        '
        'CarePlanParticipant
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.lblCertCategoryData)
        Me.Controls.Add(Me.lblCertCategory)
        Me.Controls.Add(Me.grpLinks)
        Me.Controls.Add(Me.chkExpandHistory)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.lblStaffMemberData)
        Me.Controls.Add(Me.lblStaffMember)
        Me.Controls.Add(Me.pnlView)
        Me.Controls.Add(Me.lblBFPC)
        Me.HeaderText = "Care Plan - Participant"
        Me.hpHelp.SetHelpKeyword(Me, "/Clinic_Services_Panels/Education_and_Care_Panels/Care_Plan_-_Participant_Panel." & _
                "htm")
        Me.hpHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "CarePlanParticipant"
        Me.hpHelp.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.lblBFPC, 0)
        Me.Controls.SetChildIndex(Me.pnlView, 0)
        Me.Controls.SetChildIndex(Me.lblStaffMember, 0)
        Me.Controls.SetChildIndex(Me.lblStaffMemberData, 0)
        Me.Controls.SetChildIndex(Me.btnPrint, 0)
        Me.Controls.SetChildIndex(Me.btnUpdate, 0)
        Me.Controls.SetChildIndex(Me.chkExpandHistory, 0)
        Me.Controls.SetChildIndex(Me.grpLinks, 0)
        Me.Controls.SetChildIndex(Me.pnlHeader, 0)
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        Me.Controls.SetChildIndex(Me.baseNavigatorUserControl, 0)
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.lblCertCategory, 0)
        Me.Controls.SetChildIndex(Me.lblCertCategoryData, 0)
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.bsCarePlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CParticipantCarePlanListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLinks.ResumeLayout(False)
        Me.grpLinks.PerformLayout()
        Me.pnlView.ResumeLayout(False)
        Me.pnlView.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bsCarePlan As System.Windows.Forms.BindingSource
    Friend WithEvents CParticipantCarePlanListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents grpLinks As System.Windows.Forms.GroupBox
    Friend WithEvents llbCopyGoals As System.Windows.Forms.LinkLabel
    Friend WithEvents lblStaffMember As System.Windows.Forms.Label
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents chkExpandHistory As System.Windows.Forms.CheckBox
    Friend WithEvents lblStaffMemberData As System.Windows.Forms.Label
    Friend WithEvents lblBFPC As System.Windows.Forms.Label
    Friend WithEvents hpHelp As System.Windows.Forms.HelpProvider
    Friend WithEvents cpcareplaneditor As TALMEBEX.Infrastructure.Control.CarePlanEditorParticipant
    Friend WithEvents pnlView As System.Windows.Forms.Panel
    Friend WithEvents lblCertCategoryData As System.Windows.Forms.Label
    Friend WithEvents lblCertCategory As System.Windows.Forms.Label
End Class
