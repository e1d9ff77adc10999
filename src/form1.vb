' Declares the state of the application's main form: public settings fields that other forms read
' and write, private fields for file names, timing and working values, an enum of
' estimation-method codes, and the WithEvents references to its menus, dialogs, text boxes and
' status labels. Being Partial, the class merges with any other form1 declarations into one type,
' so every method of the form shares these fields. No logic runs here; apart from nDim, each field
' keeps its type default until other code assigns it.
Imports System.IO


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Starts False, and nothing in these declarations resets it, so once code sets it the flag
    ''' stays set until code assigns it again.
    ''' </summary>
    Public syntaxError As Boolean
    '*******************************
    'declaring global variables
    '*******************************
    Public n As Integer
    Public m As Integer

    Public maxPDF As Integer
    Public preM As Integer

    ''' <summary>
    ''' This is the only field with an initializer, so it is 1 from construction, while every other
    ''' field declared here begins at 0, 0.0, False or Nothing.
    ''' </summary>
    Public nDim As Integer = 1

    Private category As Integer
    Private rep As Integer
    Private r As Integer
    Public D As Single
    Public lower As Integer
    Public upper As Integer

    ''' <summary>
    ''' Typed As Object, so member calls on these two are late-bound and resolved at run time; a
    ''' misspelt member or a wrong object type fails only when that line executes.
    ''' </summary>
    Private thetalines As Object
    Private resline As Object
    Private inputfilename As String
    Private time_elapsed As System.TimeSpan
    ''' <summary>
    ''' In Visual Basic the single As clause applies to both names, so time_started and time_now are
    ''' both DateTime, and each is DateTime.MinValue until assigned.
    ''' </summary>
    Private time_started, time_now As DateTime
    Private timetemp As Integer

    ''' <summary>
    ''' These strings start as Nothing. Concatenating them treats Nothing as an empty string, but
    ''' calling a member on them, such as .Length or .Trim, throws until a value is assigned.
    ''' </summary>
    Private filenames As String
    Private fullfilename As String
    Private filename As String
    Private batchfile As String
    Private extension As String
    Private ofilename As String
    Private filenamenow As String
    Private ext As String
    Private toggle_GeneralUse As Boolean

    Private meanX As Single
    '*******************************************************
    'Variables below are declared public so that they can
    'be accessed in the SimulCAToptions form.
    '*******************************************************
    '******************************************************
    'Modified dealing with All PAS category
    'This is the dimension for the probability matrix
    'numInterval_CMM is now defined as number of interval/categories + 1 (category 0)
    'lBound_CMM is the lower bound of the PAS.
    'cutScore_CMM is the array to store cut scores.
    'PAS_CMM is the probablities array. 
    'All above variables set as pbulic. (17 July 2009)
    '******************************************************
    Public numInterval_CMM As Integer
    Public lBound_CMM As Single
    Public uBound_CMM As Single

    ''' <summary>
    ''' These are plain Integer codes with no enum, so any value fits in them. Only estimationMethod
    ''' has a matching enum below.
    ''' </summary>
    Public itemSelectionMethod As Integer
    Public numCandidates As Integer
    Public exposureControlMethod As Integer
    Public itemUseUpdateType As Integer
    '****
    Public retireCriterion As Single '10/15/2009
    Public contentBalancingMethod As Integer
    Public initialTheta As Single '**
    Public initialThetaLower As Single
    Public initialThetaUpper As Single
    Public estimationMethod As Integer '**
    ' The codes estimationMethod holds: 1 MLE, 11 MLE with fences, 2 MAP, 3 EAP.
    Public Enum EST_METHOD
        ML = 1
        MLF = 11
        MAP = 2
        EAP = 3
    End Enum

    Public pMean As Single
    Public pSD As Single
    Public fence_up As Single
    Public fence_low As Single

    ''' <summary>
    ''' Nothing here ties the pair together, and both start at 0. A range check that uses them
    ''' before assignment therefore sees the empty interval from 0 to 0.
    ''' </summary>
    Public thetaUpperBound As Single '**
    Public thetaLowerBound As Single '**
    Public estimateJump As Single
    Public estimateJumpEnd As Integer
    Public fixedLength As Integer '**
    ''' <summary>
    ''' Like the theta bounds, minLength and maxLength both start at 0, and no declaration keeps
    ''' minLength at or below maxLength.
    ''' </summary>
    Public minLength As Integer '**
    Public maxLength As Integer '**
    Public projectedLength As Integer
    Public preLength As Integer
    Public maxSEE As Single '**
    Public currentSE As Single '**
    Public numLastItems As Integer '**
    Public limitForThetaChange As Single '**
    Public nPerSlot As Integer '**
    Public numSlotPerDay As Integer '**
    Public numReps As Integer '**
    Public getVariableError As Boolean '**
    Public nUpToDate As Integer '**
    Public nStrata As Integer
    Public c_KLI As Single
    ''' <summary>
    ''' This is a Double while most numeric settings here are Single, so it keeps about 15 to 16
    ''' significant digits instead of about 7.
    ''' </summary>
    Public seedValue As Double
    Public maxIteration As Integer

    ''' <summary>
    ''' Holds an IContainer for the form's components. It is Nothing until assigned, so any code
    ''' that disposes it must check for Nothing first.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls with Handles clauses. Assigning a new
    ''' object to one of these fields moves those handlers from the old object to the new one, and
    ''' each field is Nothing until a control is assigned.
    ''' </summary>
    Friend WithEvents ItemBox As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox_m As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox_n As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    ''' <summary>
    ''' Each open and save dialog is a separate instance, so each one keeps its own FileName, Filter
    ''' and InitialDirectory between uses.
    ''' </summary>
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents FileToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExamineeDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemParameterDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialog3 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog2 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SaveFileDialog3 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog4 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog4 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ExamineeDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemParameterDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Like the other control fields, these are Friend, so any code in the same assembly, not only
    ''' this form, can read or replace them.
    ''' </summary>
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
End Class
