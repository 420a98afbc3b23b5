' Stand-in for ArcObjects' esriSystem library (UID, IName, status bar and progressor interfaces, esriUnits),
' the SystemUI library (ICommand) and OLE's stdole font (IFontDisp, StdFont), as the add-in calls them.
Namespace ESRI.ArcGIS.esriSystem
    Public Enum esriUnits
        esriMeters = 9
    End Enum

    Public Interface IUID
        Property Value As Object
    End Interface

    ''' <summary>A class or command identifier: a GUID or ProgID string.</summary>
    Public Class UID
        Implements IUID
        Public Property Value As Object Implements IUID.Value
        Public Property SubType As Integer
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    Public Interface IName
        Function Open() As Object
    End Interface

    Public Interface IExtension
    End Interface

    Public Interface IProgressor
        Property Message As String
        Sub Show()
        Sub Hide()
    End Interface

    Public Interface IStepProgressor
        Inherits IProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property Position As Integer
    End Interface

    Public Interface IStatusBar
        Property Panes As Integer
        Sub PlayProgressAnimation(play As Boolean)
        ReadOnly Property ProgressBar As IStepProgressor
    End Interface
End Namespace

Namespace ESRI.ArcGIS.SystemUI
    Public Interface ICommand
        ReadOnly Property Checked As Boolean
    End Interface
End Namespace

Namespace stdole
    Public Interface IFontDisp
        Property Name As String
        Property Bold As Boolean
    End Interface

    Public Class StdFont
        Implements IFontDisp
        Public Property Name As String Implements IFontDisp.Name
        Public Property Bold As Boolean Implements IFontDisp.Bold
    End Class
End Namespace
