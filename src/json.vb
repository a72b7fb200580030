' Plain data classes that hold the answers of a client intake and assessment record, with no
' behaviour of their own. Nearly every value is kept as a String, so dates, scores and yes/no
' answers are neither typed nor checked here. Service_Entry nests a Health_Insurer object, and
' OniOther_Issues groups rows of ONIMainIssues and Oni_Current_Services into two lists.
' JavaScriptSerializer from the imported namespace maps public properties by name, so these
' property names act as the JSON keys.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Web.Script.Serialization

''' <summary>
''' Referral, background, concession and insurance details for one client, kept as plain text.
''' </summary>
Public Class Service_Entry
    Public Property ReferralSource As String
    Public Property ReferralContactInfo As String
    Public Property ReferralConsent As String
    Public Property CountryOfBirth As String
    Public Property IndiginousStatus As String
    Public Property HomeLanguage As String
    Public Property HelpToCommunicate As String
    Public Property InterpreterRequired As String
    Public Property PreferredLanguage As String
    Public Property PensionStatus As String
    Public Property ONI_OtherPension As String
    Public Property ConcessionNumber As String
    Public Property MedicareNumber As String
    ''' <summary>
    ''' Kept as text, so any date comparison needs the caller to parse it first.
    ''' </summary>
    Public Property MedicareExpiry As String
    Public Property Healthcare As String
    Public Property HACCDVACardholderstatus As String
    Public Property DVANumber As String
    Public Property InsuranceStatus As String
    ''' <summary>
    ''' Unlike its sibling properties this is a nested object, and as an auto-property it stays
    ''' Nothing until it is assigned.
    ''' </summary>
    Public Property Health_Insurer As Health_Insurer
End Class

''' <summary>
''' One issue row: RecordNumber links a described issue to the action recorded for it.
''' </summary>
Public Class ONIMainIssues
    Public Property RecordNumber As String
    Public Property Description As String
    Public Property Action As String
End Class


Public Class Oni_Current_Services
    Public Property RecordNumber As String
    Public Property Service As String
    Public Property Information As String
End Class


Public Class OniOther_Issues
    ''' <summary>
    ''' Both lists start as Nothing rather than empty, so code adding rows must create the list
    ''' first.
    ''' </summary>
    Public Property Oni_Other_Isseus As List(Of ONIMainIssues)
    Public Property Current_Services As List(Of Oni_Current_Services)
End Class
Public Class OniRating
    Public Property Notes As String
    Public Property q As String
End Class
''' <summary>
''' One action-plan row; Date_oni is free text with no enforced format.
''' </summary>
Public Class ONIActionPlan
    Public Property RecordNumber As String
    Public Property HealthProfessional As String
    Public Property For_Value As String
    Public Property Consent As String
    Public Property Referral As String
    Public Property Transport As String
    Public Property Feedback As String
    Public Property Date_oni As String
    Public Property Review As String
End Class
''' <summary>
''' Ten separate K10 item answers plus PP_K10_Score, which is stored rather than computed from the
''' items, so the two can disagree unless they are updated together.
''' </summary>
Public Class Psychosocial_Profile
    Public Property PP_K10_1 As String
    Public Property PP_K10_2 As String
    Public Property PP_K10_3 As String
    Public Property PP_K10_4 As String
    Public Property PP_K10_5 As String
    Public Property PP_K10_6 As String
    Public Property PP_K10_7 As String
    Public Property PP_K10_8 As String
    Public Property PP_K10_9 As String
    Public Property PP_K10_10 As String
    Public Property PP_K10_Score As String
    Public Property PP_SleepingDifficulty As String
    Public Property PP_SleepingDifficultyComments As String
End Class

Public Class Psychosocial_Profile2
    Public Property PP_PersonalSupport As String
    Public Property PP_PersonalSupportComments As String
    Public Property PP_Relationships_KeepUp As String
    Public Property PP_Relationships_Problem As String
    Public Property PP_RelationshipsComments As String
    Public Property PP_Relationships_SP As String
    Public Property PP_Relationships_SPComments As String
End Class
Public Class Living_Arrangements
    Public Property LivingArrangements As String
    Public Property LAP_LivingComments As String
    Public Property DwellingAccomodation As String
    Public Property LAP_AccomodationComments As String
    Public Property LAP_Employment As String
    Public Property LAP_EmploymentComments As String
End Class

''' <summary>
''' Decision-making and living-cost answers, each kept as text alongside one comments field.
''' </summary>
Public Class Living_Arrangements2
    Public Property LAP_MentalHealth As String
    Public Property LAP_Decision As String
    Public Property LAP_DecisionCapable As String
    Public Property LAP_FinancialDecision As String
    Public Property LAP_LivingCostDecision As String
    Public Property LAP_LivingCostDecisionComments As String

End Class
''' <summary>
''' Service eligibility answers; ONIFProfileComplete is stored independently of the nine ONIFProfile
''' values, so nothing here keeps it in step with them.
''' </summary>
Public Class Oni_Service_Eligibility
    Public Property HACCEligible As String
    Public Property DSCEligible As String
    Public Property HACCReason As String
    Public Property OtherEligible As String
    Public Property OtherEligibleDetails As String
    Public Property ONIFProfileComplete As String
    Public Property ONIFProfile1 As String
    Public Property ONIFProfile2 As String
    Public Property ONIFProfile3 As String
    Public Property ONIFProfile4 As String
    Public Property ONIFProfile5 As String
    Public Property ONIFProfile6 As String
    Public Property ONIFProfile7 As String
    Public Property ONIFProfile8 As String
    Public Property ONIFProfile9 As String

End Class
