''' <summary>
''' Shared state read directly by FishCalc and InhalationCalc, so it must be filled before either
''' runs. The ged weights scale each age-group term of both cancer sums; a weight left at its
''' default of 0 drops that age group.
''' </summary>
Public Class [Global]

    Public Shared xmlTitle As System.Xml.XmlNodeList
    Public Shared xmlMode As System.Xml.XmlNodeList
    Public Shared xmlGLCList As System.Xml.XmlNodeList
    Public Shared xmlPollutantList As System.Xml.XmlNodeList
    Public Shared xmlPollutantNum As System.Xml.XmlNodeList
    Public Shared xmlPathwayRecConc As System.Xml.XmlNodeList
    Public Shared xmlOutput As System.Xml.XmlNodeList
    Public Shared xmlRiskScenario As System.Xml.XmlNodeList
    ''' <summary>
    ''' InhalationCalc reads xmlPathways(0) on every call, not only in Tier 2; a missing element
    ''' throws, and the run ends with an error.
    ''' </summary>
    Public Shared xmlPathways As System.Xml.XmlNodeList
    ''' <summary>
    ''' Read as xmlTier2(0) only when Tier2 is True; an empty list or a missing child element
    ''' throws, and the run ends with an error.
    ''' </summary>
    Public Shared xmlTier2 As System.Xml.XmlNodeList
    Public Shared xmlAppend As System.Xml.XmlNodeList
    Public Shared xmlReceptor As System.Xml.XmlNodeList
    Public Shared xmlSource As System.Xml.XmlNodeList
    Public Shared xmlVersion As System.Xml.XmlNodeList

    'Used for incremental risk prioritization.  Decides which receptor to calculate risks for since not all
    'receptors are used when multiple location analysis is not being done.
    Public Shared RecInd As Integer

    'Holds the source name.
    Public Shared SrcName As String

    Public Shared Tier2WWC As String = ""

    Public Shared TAppend As Boolean

    'These shared variables store relative weights for gestational exposure duration that are used in
    'cancer risk calculations
    Public Shared ged3rdTrimester As Single  '3rd trimester
    Public Shared ged0to2 As Single          '0-2 years
    Public Shared ged2to9 As Single          '2-9 years
    Public Shared ged2to16 As Single         '2-16 years
    Public Shared ged16to30 As Single        '16-30 years
    Public Shared ged16to70 As Single        '16-70 years

End Class
