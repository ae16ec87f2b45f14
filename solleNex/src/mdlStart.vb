''' <summary>
''' Holds process-wide state shared across the application: school and academic-year details, login
''' user, server and path settings, selection results, and fixed ids for tabulation parts, terms,
''' scales, assessments, subjects, courses and trials. Because this is a Module, each Public field
''' has a single copy that any code reads or writes directly, with no locking. Fields without an
''' initializer hold their type defaults (0, False or Nothing) until assigned, so readers must not
''' assume they are filled in. Constants are compiled into the code that uses them.
''' </summary>
Module mdlStart
   Public gInstallationId As String
   Public geSSSchoolId As String
#Region "SelectString"
   ''' <summary>
   ''' These sentinel ids are negative and distinct, so Select, All, Custom, Blank and NonBlank can
   ''' be told apart by value. They are Long, so comparing them with Long ids needs no conversion.
   ''' </summary>
   Public Const gCnstSelect As Long = -99999
   Public Const gCnstAll As Long = -9999
   Public Const gCnstCustom As Long = -9998
   Public Const gCnstBlank As Long = -9997
   Public Const gCnstNonBlank As Long = -9996
   ''' <summary>
   ''' Values start at 1, so a zero (the default of an unassigned variable of this type) matches no
   ''' member.
   ''' </summary>
   Public Enum genumRemarksCategory
      RmCatTrial = 1
      RmCatPeriodAssessment = 2
      RmCatTerm = 3
      RmCatFinal = 4
   End Enum
   Public Enum genumPromotionMethod
      proMtOverAll = 1
      proMtInternalandTerminal = 2
      proMtInternalorTerminal = 3
   End Enum
   Public gIsFeesModule As Boolean
   Public gIsUASModule As Boolean
   Public gIsStateModule As Boolean
#End Region
#Region "Normal Select Values"
   Public Const gCnstsiblingId As Long = 50
   Public Const gCnstGeneralStudentId As Long = 1

#End Region

   Public gSchoolFirstName As String
   Public gSchoolSecondName As String
   Public gSchoolPlace As String
   Public gAcademicYearID As Integer
   Public gAcademicYearDesc As String

   Public gTranDate As String


   Public gSelectReturnId As Long
   Public prnDir As String
   Public gServerName As String
   Public gDataPath As String
   Public gIsServer As Boolean


   'Login Details
   Public gLoginUserId As Long
   Public gLoginUserName As String
   Public gLoginUserPowerId As Long
   ''' <summary>
   ''' uMenu is 1 here and also 1 in gEnumObjectType, but uPage is 2 here and 3 there, so always
   ''' qualify members with the enum name.
   ''' </summary>
   Public Enum eUserLevel
      uMenu = 1
      uPage = 2
   End Enum

   ''' <summary>
   ''' Values are set explicitly and do not follow declaration order, so reordering the members
   ''' leaves the numbers unchanged.
   ''' </summary>
   Public Enum gEnumAction
      SaveAction = 3
      EditAction = 1
      DeleteAction = 2
   End Enum

   Public Enum gEnumObjectType
      uMenuBar = 0
      uMenu = 1
      uSubMenu = 2
      uPage = 3
   End Enum

   Public Enum gEnumPassengerType
      studentPassenger = 1
      staffPassenger = 2
   End Enum
   'Formatting
   Public isAuthenticatedUser As String = ""
   Public strAction As String = ""
   ''' <summary>
   ''' CDate parses this text when the module initializes, using the current culture's date rules.
   ''' </summary>
   Public gcnstDtpMinDate As Date = CDate("01/Jan/1980")
   Public gSelCustomFormatID As Integer = -1
   Public gTabulationType As String
   Public gls2019TabulationMethd As String = "2019-2020"
   Public glsOldTabulationMethod As String = "2018-2019"
   Public gls2019AcademicYr As String = "2019"
#Region "2019-20 prerequsite Id"
   'Date:21-06-2019
   Public gcnstPart1Id As Byte = 1
   ''' <summary>
   ''' The part, term, scale, assessment and subject ids reuse small numbers (1 to 15) across
   ''' groups, so an id only has meaning within the group it is compared in. They are declared Byte,
   ''' which holds 0 to 255.
   ''' </summary>
   Public gcnstPart2Id As Byte = 2
   Public gcnstPart3Id As Byte = 3
   Public gcnstPart1 As String = "Part-1"
   Public gcnstPart2 As String = "Part-2"
   Public gcnstPart3 As String = "Part-3"
   Public gcnstTerm1Id As Byte = 1
   Public gcnstTerm2Id As Byte = 2
   Public gcnstTerm3Id As Byte = 3
   Public gcnstThreePointScaleId As Byte = 1
   Public gcnstFifthPointScaleId As Byte = 2
   Public gcnstEightPointScaleId As Byte = 3
   Public gcnstPeriodicalTestId As Byte = 1
   Public gcnstNoteBookSubmissionId As Byte = 2
   Public gcnstSubjectEnrichmentActivityId As Byte = 3
   Public gcnstHalfYearlyExamId As Byte = 4
   Public gcnstAnnualExamId As Byte = 5
   Public gcnstCoScholasticId As Byte = 6
   Public gcnstPenPaperTestId As Byte = 7
   Public gcnstMultipleAssessmentId As Byte = 8
   Public gcnstPortfolioId As Byte = 9
   Public gcnstEnglishId As Byte = 1
   Public gcnstLanguage2Id As Byte = 2
   Public gcnstLanguage3Id As Byte = 3
   Public gcnstMathematicsId As Byte = 4
   Public gcnstScienceId As Byte = 5
   Public gcnstSocialScienceId As Byte = 6
   Public gcnstHindiId As Byte = 7
   Public gcnstMalayalamId As Byte = 8
   Public gcnstSanskritId As Byte = 9
   Public gcnstArabicId As Byte = 10
   Public gcnstUrduId As Byte = 11
   Public gcnstWorkEducationId As Byte = 12
   Public gcnstArtEducationId As Byte = 13
   Public gcnstHealthAndPhysicalEducationId As Byte = 14
   Public gcnstDisciplineId As Byte = 15
#End Region
#Region "NewTabulation Constants"
   ''' <summary>
   ''' Course codes are strings, so they compare as text: "10" sorts before "2", and numeric
   ''' ordering needs a conversion first.
   ''' </summary>
   Public gcnstCourseZero As String = "0"
   Public gcnstCourseLKG As String = "LKG"
   Public gcnstCourseUKG As String = "UKG"
   Public gcnstCourseONE As String = "1"
   Public gcnstCourseTwo As String = "2"
   Public gcnstCourseThree As String = "3"
   Public gcnstCourseFour As String = "4"
   Public gcnstCourseFive As String = "5"
   Public gcnstCourseSix As String = "6"
   Public gcnstCourseSeven As String = "7"
   Public gcnstCourseEight As String = "8"
   Public gcnstCourseNine As String = "9"
   Public gcnstCourseTen As String = "10"
   Public gcnstCoursePlusOne As String = "11"
   Public gcnstCoursePlusTwo As String = "12"
   'Date:07-08-2019
   Public gcnstWETrialId As Byte = 101
   ''' <summary>
   ''' These trial ids run from 101 to 111, which fits within the Byte maximum of 255.
   ''' </summary>
   Public gcnstAETrialId As Byte = 102
   Public gcnstHPETrialId As Byte = 103
   Public gcnstDisciplineTrialId As Byte = 104
   Public gcnstPT1TrialId As Byte = 105
   Public gcnstPT2TrialId As Byte = 106
   Public gcnstPT3TrialId As Byte = 107
   Public gcnstNBS1TrialId As Byte = 108
   Public gcnstSEA1TrialId As Byte = 109
   Public gcnstHalfYearlyExamTrialId As Byte = 110
   Public gcnstAnnualExamTrialId As Byte = 111
   'Date:13-08-2019
   Public gcnstPPT1TrialId As Long = 501
   ''' <summary>
   ''' These ids are declared Long because 501 to 507 exceed the Byte maximum of 255.
   ''' </summary>
   Public gcnstPPT2TrialId As Long = 502
   Public gcnstPPT3TrialId As Long = 503
   Public gcnstMA1TrialId As Long = 504
   Public gcnstMA2TrialId As Long = 505
   Public gcnstMA3TrialId As Long = 506
   Public gcnstPF1TrialId As Long = 507
   'Date:15-08-2019
   Public glsNewTabulationMethod As Boolean

#End Region
#Region "File Path"
   Public gPhotoPath As String
#End Region

   Public gMachineName As String

   Public gISSMSOption As Boolean
   Public gISWebConnectivity As Boolean
   ''' <summary>
   ''' These start as String.Empty instead of Nothing, so methods such as Length or Trim can be
   ''' called on them before any assignment.
   ''' </summary>
   Public gSelectStringId As String = String.Empty
   Public gSelectStringCol As String = String.Empty
   Public gSelectStringCol1 As String = String.Empty
   Public gSelectStringCol2 As String = String.Empty
   Public gSelectStringCol3 As String = String.Empty
   Public gSelectStringCol4 As String = String.Empty
   Public gSelectStringCol5 As String = String.Empty
   Public gSelectStringCol6 As String = String.Empty
   Public gSelectStringCol7 As String = String.Empty
   Public gSelectStringCol8 As String = String.Empty
   Public gSelectStringCol9 As String = String.Empty
   Public gSelectStringCol10 As String = String.Empty
#Region "SMS/Web Settings"
   Public Const gSchoolPassword As String = "§šj"
   Public Const gRegPassword As String = "§ši"
   Public Const gCnstTrue As String = "‹‰Œ|"
   Public Const gCnstFalse As String = "}xƒŠ|"
   Public Const gCnstProgrammerPwd As String = ChrW(127) & "Œ}o‹Œ{x|‰"
   Public Const gCnstAuthorized As String = "z†‰‰|z‹"
   Public Const gCnstUnAutherized As String = "Ž‰†…~"
#End Region

   ''' <summary>
   ''' The value -1 differs from every selection sentinel above, so it cannot be mistaken for one of
   ''' them.
   ''' </summary>
   Public Const gCnstInitialState As Long = -1
   Public Const gCnstAdministratorId As Integer = 1
   Public Const gCnstAppName As String = "solleNex"
   Public Const gCnstReservedIdLimit As Long = 100

End Module
