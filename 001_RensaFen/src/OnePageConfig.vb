<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These Public arrays stay Nothing until something assigns them. Reading Length, UBound or an
    ''' element before that throws NullReferenceException. Because they are Public, any code holding
    ''' this form can replace them or change their elements.
    ''' </summary>
    Public DeviceFamilyList3(,) As String

    ''' <summary>
    ''' Two-dimensional arrays are indexed as (row, column). UBound alone gives only the last row,
    ''' so use GetUpperBound(1) or UBound(array, 2) for the column limit.
    ''' </summary>
    Public DC6288DeviceList(,) As String
    Public DC6388DeviceList(,) As String

    Public DC6688DeviceList3(,) As String

    ''' <summary>
    ''' Dim at class level makes these flags Private to the form. Each starts False and keeps its
    ''' value across every event until code sets it again.
    ''' </summary>
    Dim SelectFamilyCombo_Event As Boolean
    Dim SelectDeviceCombo_Event As Boolean
    Dim SelectPartNoCombo_Event As Boolean
    Dim SelectSLBoardCombo_Event As Boolean
    Dim SelectFreqCombo_Event As Boolean
    Dim SelectProgSizeCombo_Event As Boolean
    Dim SelectDeviceNo_Event As Boolean

    ''' <summary>
    ''' Both start at 0 until assigned, so 0 is also what any reader sees before the first
    ''' assignment.
    ''' </summary>
    Dim ImportPrjStatus As Integer
    Dim AnyMiscStatus As Integer

    ''' <summary>
    ''' This starts False and stays so until code on this form sets it.
    ''' </summary>
    Dim AllowCloseApp As Boolean

    ''' <summary>
    ''' The step helpers shared with the old wizard (CheckFile, FlashSize_FormLoad,
    ''' OscFrequency_FormLoad) also set that wizard's Next button and second frequency label. This
    ''' form has neither, so the helpers get these two, which are never shown.
    ''' </summary>
    Dim WizardNextButton As New Button
    Dim WizardFreqLabel2 As New Label

    ''' <summary>
    ''' The block /SLPL and /SLPA2R read from the SLP board, for the result file.
    ''' </summary>
    Dim SLP_Block(127) As Byte

    ''' <summary>
    ''' Set while the Test layout (Environment_DC) is in place: there Option 2 offers the jobs of
    ''' the chosen board (RstMiscBox).
    ''' </summary>
    Dim TestLayout As Boolean

End Class
