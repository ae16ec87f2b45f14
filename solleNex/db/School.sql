-- School<year>.mdb (e.g. School2024.mdb): one database per academic year, as SQLite for the Jet
-- stand-in. Only the tables and columns that solleNex reads or writes, as they stand after
-- frmPatch. Text columns compare case-insensitively, as in Jet. Yes/No columns are BOOLEAN
-- (Jet's True is -1). Flags named Is...Online hold 'Y' once the record has gone to the portal.
-- Build: sqlite3 School2024.mdb < School.sql

-- Masters
CREATE TABLE Sections (SectionID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, ShortName TEXT COLLATE NOCASE,
  SlOrder INTEGER, ConfirmSection TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE Courses (CourseID INTEGER PRIMARY KEY, SectionID INTEGER, Description TEXT COLLATE NOCASE, CourseOrder INTEGER,
  ConfirmCourse TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE Divisions (DivisionID INTEGER PRIMARY KEY, CourseID INTEGER, Description TEXT COLLATE NOCASE, SlOrder INTEGER,
  ClassTeacher INTEGER, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE DisabilityMaster (DisabilityId INTEGER PRIMARY KEY, Disability TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE Languages (LanguageID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, SlOrder INTEGER, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE HouseGroups (HouseGroupID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, ShortForm TEXT COLLATE NOCASE,
  Color TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE Relations (RelationID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE Designation (DesignationID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE AreaMaster (AreaId INTEGER PRIMARY KEY, Area TEXT COLLATE NOCASE);

-- Students and staff (their register rows, DOB, parents' names, are in Register.mdb)
CREATE TABLE Students (AdmissionNo INTEGER PRIMARY KEY, AdmissionNoActual TEXT COLLATE NOCASE, Name TEXT COLLATE NOCASE,
  Gender TEXT COLLATE NOCASE, CourseID INTEGER, DivisionID INTEGER, ClassNo INTEGER, HouseGroupID INTEGER, AreaId INTEGER,
  DisabilityId INTEGER, Address TEXT COLLATE NOCASE, GName TEXT COLLATE NOCASE, GEmail TEXT COLLATE NOCASE,
  GMobileNo TEXT COLLATE NOCASE, GRelationID INTEGER, Height TEXT COLLATE NOCASE, Weight TEXT COLLATE NOCASE,
  VisionL TEXT COLLATE NOCASE, VisionR TEXT COLLATE NOCASE, Teeth TEXT COLLATE NOCASE, OralHygiene TEXT COLLATE NOCASE,
  Ailment TEXT COLLATE NOCASE, TerminationStatus BOOLEAN DEFAULT 0,
  IsInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsAttendanceInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsStudentPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsFatherPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsMotherPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsGuardianPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsDetailedFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsBusFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsDetailedBusFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsStudentProfileSyncedTELVILIOOnline TEXT COLLATE NOCASE, IsStudentPhotoSyncedTELVILIOOnline TEXT COLLATE NOCASE);
-- Students removed by the ERP; frmPatch gives it the same flags as Students.
CREATE TABLE del_Students (AdmissionNo INTEGER,
  IsInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsAttendanceInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsStudentPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsFatherPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsMotherPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsGuardianPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsDetailedFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsBusFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsDetailedBusFeesSummaryInsertedTELVILIOOnline TEXT COLLATE NOCASE,
  IsStudentProfileSyncedTELVILIOOnline TEXT COLLATE NOCASE, IsStudentPhotoSyncedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE StudentParentDetails (AdmissionNo INTEGER PRIMARY KEY, FatherEmail TEXT COLLATE NOCASE, FatherMobile TEXT COLLATE NOCASE,
  MotherEmail TEXT COLLATE NOCASE, MotherMobile TEXT COLLATE NOCASE);
-- RelationID 50 is a sibling (gCnstsiblingId).
CREATE TABLE StudentRelatives (StudentAdmissionNo INTEGER, RelativeAdmissionNo INTEGER, RelationID INTEGER);
CREATE TABLE WebUserDetails (AdmissionNo INTEGER PRIMARY KEY, UserId TEXT COLLATE NOCASE, UserPwd TEXT COLLATE NOCASE);
CREATE TABLE Staffs (StaffID INTEGER PRIMARY KEY, Name TEXT COLLATE NOCASE, ShortName TEXT COLLATE NOCASE, SectionID INTEGER,
  DesignationID INTEGER, TeachingStaff BOOLEAN DEFAULT 0, MobileNo TEXT COLLATE NOCASE, Email TEXT COLLATE NOCASE,
  Address TEXT COLLATE NOCASE, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE, IsStaffPhotoInsertedTELVILIOOnline TEXT COLLATE NOCASE);

-- Attendance ('A' marks an absent half day)
CREATE TABLE StudentAttendanceMaster (AttendanceId INTEGER PRIMARY KEY, DivisionId INTEGER, AttDate DATETIME);
CREATE TABLE StudentAttendanceDetails (AttendanceId INTEGER, AdmissionNo INTEGER, ForNoon TEXT COLLATE NOCASE, AfterNoon TEXT COLLATE NOCASE);
CREATE TABLE StudentCalendarDetails (CourseID INTEGER, CalendarDate DATETIME, Holiday TEXT COLLATE NOCASE);

-- State tabulation (report cards by part, subject and evaluation)
CREATE TABLE Part (PartId INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE Subjects (SubjectID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE Evaluation (EvaluationID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE);
CREATE TABLE EvalutionMehtod (CourseID INTEGER, EvaluationID INTEGER, EvaluationMethod TEXT COLLATE NOCASE);
CREATE TABLE GradeMaster (SectionID INTEGER, PartId INTEGER, Score DOUBLE, Grade TEXT COLLATE NOCASE);
CREATE TABLE TabCourseSubject (TabCourseSubjectId INTEGER PRIMARY KEY, CourseID INTEGER, PartId INTEGER, SubjectID INTEGER,
  IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE TabScoreSettings (TabCourseSubjectId INTEGER, EvaluationID INTEGER, TEMax DOUBLE, PEMax DOUBLE, CEMax DOUBLE, TheoryMax DOUBLE);
CREATE TABLE TabSubSubjectMaxScore (TabCourseSubjectId INTEGER, SubSubjectId INTEGER, EvaluationID INTEGER, TEMaxScore DOUBLE, CEMaxScore DOUBLE);
CREATE TABLE TabUserPowerSettings (UserId INTEGER, TabCourseSubjectId INTEGER, DivisionId INTEGER, SubjectId INTEGER);
CREATE TABLE TabMaster (TabMasterId INTEGER PRIMARY KEY, CourseId INTEGER, DivisionId INTEGER, PartId INTEGER, EvaluationId INTEGER,
  SubjectId INTEGER, TabDate DATETIME, EnteredBy INTEGER);
CREATE TABLE TabDetails (TabMasterId INTEGER, AdmissionNo INTEGER, Attendance TEXT COLLATE NOCASE, CEScore DOUBLE, CEGrade TEXT COLLATE NOCASE,
  TEScore DOUBLE, TEGrade TEXT COLLATE NOCASE, Theory DOUBLE, Practical DOUBLE, Grade TEXT COLLATE NOCASE);
CREATE TABLE TabSubSubjectScoreEntryMaster (TabSubSubjectScoreEntryID INTEGER PRIMARY KEY, CourseId INTEGER, DivisionId INTEGER,
  PartId INTEGER, EvaluationId INTEGER, SubSubjectId INTEGER, TabDate DATETIME, EnteredBy INTEGER);
CREATE TABLE TabSubSubjectScoreEntryDetails (TabSubSubjectScoreEntryID INTEGER, AdmissionNo INTEGER, CEScore DOUBLE,
  CEGrade TEXT COLLATE NOCASE, TEScore DOUBLE, TEGrade TEXT COLLATE NOCASE, Grade TEXT COLLATE NOCASE);
-- Created by frmPatch (gIsStateModule); UploadId comes from getNewId.
CREATE TABLE TabUploadMarkEntryeSSOnline (UploadId INTEGER PRIMARY KEY, StaffId INTEGER NOT NULL, DivisionId INTEGER NOT NULL,
  TabCourseSubjectId INTEGER NOT NULL, SubSubjectId INTEGER, EvaluationId INTEGER NOT NULL, TEMax INTEGER, PEMax INTEGER, CEMax INTEGER,
  TECaption TEXT COLLATE NOCASE, PECaption TEXT COLLATE NOCASE, CECaption TEXT COLLATE NOCASE, DownloadStatus TEXT COLLATE NOCASE NOT NULL,
  IsJsonGenerated TEXT COLLATE NOCASE NOT NULL, UploadStatus TEXT COLLATE NOCASE, EntryMethod TEXT COLLATE NOCASE NOT NULL,
  OnlineBatchImportId TEXT COLLATE NOCASE, UploadDate DATETIME, DownloadDate DATETIME);
CREATE TABLE TabUploadReportCardeSSOnline (UploadId INTEGER PRIMARY KEY, UploadStatus TEXT COLLATE NOCASE);

-- UAS (assessment) exams: course part > course subject > assessment > trial (term) > tool
CREATE TABLE USAPartMaster (PartId INTEGER PRIMARY KEY, PartName TEXT COLLATE NOCASE, PartOrder INTEGER, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE USASubjectMaster (SubjectId INTEGER PRIMARY KEY, SubjectName TEXT COLLATE NOCASE, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE USAToolMaster (ToolId INTEGER PRIMARY KEY, ToolName TEXT COLLATE NOCASE, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE USATermMaster (TermId INTEGER PRIMARY KEY, TermName TEXT COLLATE NOCASE, TermOrder INTEGER);
CREATE TABLE USATrialMaster (TrialId INTEGER PRIMARY KEY, TrialName TEXT COLLATE NOCASE);
CREATE TABLE USAAssessmentMaster (AssessmentId INTEGER PRIMARY KEY, AssessmentShort TEXT COLLATE NOCASE);
CREATE TABLE USAGradeMaster (GradeId INTEGER PRIMARY KEY, GradeTypeId INTEGER, GradeName TEXT COLLATE NOCASE, GradePoint DOUBLE,
  MinPercentage DOUBLE, MaxPercentage DOUBLE);
CREATE TABLE USACoursePart (CoursePartId INTEGER PRIMARY KEY, CourseId INTEGER, PartId INTEGER, EntryMethod TEXT COLLATE NOCASE, GradeTypeId INTEGER);
CREATE TABLE USACourseSubject (CourseSubjectId INTEGER PRIMARY KEY, CoursePartId INTEGER, SubjectId INTEGER, IsInsertedeSSOnline TEXT COLLATE NOCASE);
CREATE TABLE USACourseSubjectAssessment (CourseSubjectAssessmentId INTEGER PRIMARY KEY, CourseSubjectId INTEGER, AssessmentId INTEGER);
CREATE TABLE USACourseSubjectTrial (CourseSubjectTrialId INTEGER PRIMARY KEY, CourseSubjectAssessmentId INTEGER, TermId INTEGER,
  TrialId INTEGER, MaxMark DOUBLE);
CREATE TABLE USACourseSubjectTrialTool (CourseSubjectTrialToolId INTEGER PRIMARY KEY, CourseSubjectTrialId INTEGER, ToolId INTEGER,
  MaxMark DOUBLE, ToolOrder INTEGER);
CREATE TABLE USACourseSubSubjectTrial (CourseSubSubjectTrialId INTEGER PRIMARY KEY, CourseSubjectTrialId INTEGER, CourseSubjectId INTEGER,
  SubjectId INTEGER, MaxScore DOUBLE);
CREATE TABLE USACourseSubSubjectTrialTool (CourseSubSubjectTrialToolId INTEGER PRIMARY KEY, CourseSubSubjectTrialId INTEGER, ToolId INTEGER,
  MaxMark DOUBLE, ToolOrder INTEGER);
CREATE TABLE USAStudentOptions (AdmissionNo INTEGER, CourseSubjectId INTEGER, SubjectId INTEGER);
CREATE TABLE USAUserPower (UserId INTEGER, CourseSubjectId INTEGER, DivisionId INTEGER, SubjectId INTEGER, ToolId INTEGER);
CREATE TABLE USAUserPowerSubSubject (UserId INTEGER, CourseSubjectId INTEGER, DivisionId INTEGER, SubjectId INTEGER);
CREATE TABLE USAUserPowerFinal (FinalId INTEGER PRIMARY KEY, CourseSubjectTrialId INTEGER, CourseSubjectId INTEGER, DivisionId INTEGER,
  Finalised TEXT COLLATE NOCASE, LockDate DATETIME);
-- Marks; every key comes from getNewId.
CREATE TABLE USATrialMarkEntry (TrialEntryId INTEGER PRIMARY KEY, CourseSubjectTrialId INTEGER, CourseSubjectId INTEGER, TermId INTEGER);
CREATE TABLE USATrialMarkEntryDet (TrialEntryDetId INTEGER PRIMARY KEY, TrialEntryId INTEGER, AdmissionNo INTEGER, Mark DOUBLE,
  MarkInPer DOUBLE, GradeId INTEGER, Attendance TEXT COLLATE NOCASE, Description TEXT COLLATE NOCASE);
CREATE TABLE USATrialEntryBy (TrialEntryById INTEGER PRIMARY KEY, TrialEntryId INTEGER, DivisionId INTEGER, SubjectId INTEGER,
  StaffId INTEGER, CheckStaffId INTEGER, UserId INTEGER, EntryDate DATETIME);
CREATE TABLE USAToolMarkEntryDet (ToolEntryDetId INTEGER PRIMARY KEY, TrialEntryDetId INTEGER, CourseSubjectTrialToolId INTEGER,
  Mark DOUBLE, MarkInPer DOUBLE, GradeId INTEGER, Description TEXT COLLATE NOCASE);
CREATE TABLE USASubSubjectTrialMarkEntry (SubSubjectTrialEntryId INTEGER PRIMARY KEY, CourseSubSubjectTrialId INTEGER,
  CourseSubjectId INTEGER, TermId INTEGER);
CREATE TABLE USASubSubjectTrialMarkEntryDet (SubSubjectTrialEntryDetId INTEGER PRIMARY KEY, SubSubjectTrialEntryId INTEGER,
  AdmissionNo INTEGER, Mark DOUBLE, MarkInPer DOUBLE, GradeId INTEGER, Attendance TEXT COLLATE NOCASE);
CREATE TABLE USASubSubjectTrialEntryBy (SubSubjectTrialEntryById INTEGER PRIMARY KEY, SubSubjectTrialEntryId INTEGER, DivisionId INTEGER,
  StaffId INTEGER, CheckStaffId INTEGER, UserId INTEGER, EntryDate DATETIME);
CREATE TABLE USASubSubjectToolMarkEntryDet (SubSubjectToolEntryDetId INTEGER PRIMARY KEY, SubSubjectTrialEntryDetId INTEGER,
  CourseSubSubjectTrialToolId INTEGER, Mark DOUBLE, MarkInPer DOUBLE, GradeId INTEGER);
-- Created by frmPatch (gIsUASModule).
CREATE TABLE USAUploadMarkEntryeSSOnline (UploadId INTEGER PRIMARY KEY, StaffId INTEGER NOT NULL, DivisionId INTEGER NOT NULL,
  CourseSubjectId INTEGER NOT NULL, OptionSubjectId INTEGER, SubSubjectId INTEGER, ToolId INTEGER, TermId INTEGER NOT NULL,
  TrialId INTEGER NOT NULL, TEMax INTEGER, PEMax INTEGER, CEMax INTEGER, TECaption TEXT COLLATE NOCASE, PECaption TEXT COLLATE NOCASE,
  CECaption TEXT COLLATE NOCASE, DownloadStatus TEXT COLLATE NOCASE NOT NULL, IsJsonGenerated TEXT COLLATE NOCASE NOT NULL,
  UploadStatus TEXT COLLATE NOCASE, OnlineBatchImportId TEXT COLLATE NOCASE, UploadDate DATETIME, DownloadDate DATETIME);
CREATE TABLE USAUploadReportCardeSSOnline (Id INTEGER PRIMARY KEY, AdmissionNo INTEGER NOT NULL, UploadDate DATETIME NOT NULL,
  RemarksCategoryId INTEGER NOT NULL, TermId INTEGER, TrialId TEXT COLLATE NOCASE);

-- Fees (used when the Fees menu is on). Fee heads in groups, paid in instalments.
CREATE TABLE unGroupMaster (GroupId INTEGER PRIMARY KEY, GroupType TEXT COLLATE NOCASE, BillNoPrefix TEXT COLLATE NOCASE, StartingBillNo INTEGER);
CREATE TABLE unFeesMaster (FeesId INTEGER PRIMARY KEY, FeesName TEXT COLLATE NOCASE, GroupId INTEGER, FeesOrder INTEGER);
CREATE TABLE unInstallmentMaster (InstallmentId INTEGER PRIMARY KEY, InstallmentName TEXT COLLATE NOCASE, InstallmentOrder INTEGER,
  DueDate DATETIME, ColStartDate DATETIME, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE unFeesSchedule (CourseID INTEGER, AdmissionTypeId INTEGER, FeesId INTEGER, InstallmentId INTEGER, Amount DOUBLE,
  Narration TEXT COLLATE NOCASE);
CREATE TABLE unStudentAdmissionType (AdmissionNo INTEGER PRIMARY KEY, AdmissionTypeId INTEGER);
CREATE TABLE unStudentFeesSchedule (AdmissionNo INTEGER, FeesId INTEGER, InstallmentId INTEGER, Amount DOUBLE, Narration TEXT COLLATE NOCASE);
CREATE TABLE unStudentFeesAddOrLess (AdmissionNo INTEGER, FeesId INTEGER, InstallmentId INTEGER, Amount DOUBLE,
  FeesConcession TEXT COLLATE NOCASE, Narration TEXT COLLATE NOCASE);
CREATE TABLE unStudentsAvoided (AdmissionNo INTEGER PRIMARY KEY);
CREATE TABLE unFineSetting (SettingId INTEGER PRIMARY KEY, CourseId INTEGER, InstallmentId INTEGER);
CREATE TABLE unFineSettingDet (SettingId INTEGER, FineDate DATETIME, Amount DOUBLE);
-- Bills: a header per bill (BillNoId from getNewIdFromAccess) and its lines. ByCheque is the payment mode.
CREATE TABLE unFeesCollection (BillNoId INTEGER PRIMARY KEY, BillNo TEXT COLLATE NOCASE, BillNoCode INTEGER, BillNoSeries INTEGER,
  ColDate DATETIME, AdmissionNo INTEGER, Fine DOUBLE, Discount DOUBLE, AmtPaid DOUBLE, Balance DOUBLE, UserId INTEGER,
  Advance TEXT COLLATE NOCASE, BouncedCheque TEXT COLLATE NOCASE, ByCheque TEXT COLLATE NOCASE, Cancelled TEXT COLLATE NOCASE,
  isBBPS BOOLEAN DEFAULT 0, BBPSGatewayId INTEGER, TELVILIOOnlineId TEXT COLLATE NOCASE);
CREATE TABLE unFeesCollectionDet (BillNoId INTEGER, InstallmentId INTEGER, FeesId INTEGER, Amount DOUBLE, ConcessionAmount DOUBLE,
  Narration TEXT COLLATE NOCASE);
CREATE TABLE unFeesBillNo (BillNo TEXT COLLATE NOCASE PRIMARY KEY);
CREATE TABLE unFeesCollectionDelete (BillNo TEXT COLLATE NOCASE, AdmissionNo INTEGER);
CREATE TABLE unFeesAdvanceSettled (FeesSettledId INTEGER PRIMARY KEY, AdmissionNo INTEGER);
CREATE TABLE unFeesAdvanceSettledDet (FeesSettledId INTEGER, FeesId INTEGER, InstallmentId INTEGER, Amount DOUBLE);
CREATE TABLE unTempFeesCollection (BillNoId INTEGER PRIMARY KEY, BillNoSeries INTEGER, ByCheque TEXT COLLATE NOCASE);
CREATE TABLE unTempFeesCollectionDet (BillNoId INTEGER, FeesId INTEGER);
CREATE TABLE unMiscFeesCollection (BillNoId INTEGER PRIMARY KEY, BillNo TEXT COLLATE NOCASE, BillNoSeries INTEGER, ColDate DATETIME,
  AdmissionNo INTEGER, ByCheque TEXT COLLATE NOCASE);
CREATE TABLE unMiscFeesCollectionDet (BillNoId INTEGER, FeesId INTEGER, Amount DOUBLE);
CREATE TABLE unTempMiscFeesCollection (BillNoSeries INTEGER, ByCheque TEXT COLLATE NOCASE);
CREATE TABLE unBBPSGateway (GatewayId INTEGER PRIMARY KEY, GatewayName TEXT COLLATE NOCASE);
-- Online payment accounts (merchant) per section and fee head.
CREATE TABLE unAccountMerchant (AccountMerchantId INTEGER PRIMARY KEY, AccountMerchantCode TEXT COLLATE NOCASE, IFSC TEXT COLLATE NOCASE,
  AccountNo TEXT COLLATE NOCASE);
CREATE TABLE unAccountMerchantFees (SettingId INTEGER PRIMARY KEY, AccountMerchantId INTEGER, SectionId INTEGER,
  FeesFine TEXT COLLATE NOCASE, BusFees TEXT COLLATE NOCASE, BusFine TEXT COLLATE NOCASE);
CREATE TABLE unAccountMerchantFeesDet (SettingId INTEGER, FeesId INTEGER);

-- Bus fees: buses, stops, months (MonthId) and what each stop costs a month.
CREATE TABLE unBusMaster (BusId INTEGER PRIMARY KEY, BusName TEXT COLLATE NOCASE);
CREATE TABLE unStopMaster (StopId INTEGER PRIMARY KEY, StopName TEXT COLLATE NOCASE);
CREATE TABLE unBusStop (BusStopId INTEGER PRIMARY KEY, BusId INTEGER, StopId INTEGER, Amount DOUBLE);
CREATE TABLE unBusMonths (MonthId INTEGER PRIMARY KEY, BusMonthName TEXT COLLATE NOCASE, BusMonthOrder INTEGER, DueDate DATETIME,
  ColStartDate DATETIME, IsInsertedTELVILIOOnline TEXT COLLATE NOCASE);
CREATE TABLE unBusSchedule (BusStopId INTEGER, MonthId INTEGER, PassengerTypeId INTEGER, Amount DOUBLE);
CREATE TABLE unStudentBusStop (AdmissionNo INTEGER PRIMARY KEY, BusStopId INTEGER);
CREATE TABLE unStudentBusStopChange (AdmissionNo INTEGER, MonthId INTEGER, BusStopId INTEGER);
CREATE TABLE unTempBusStopChange (AdmissionNo INTEGER, BusMonthId INTEGER, CalcAmount DOUBLE);
CREATE TABLE unStudentBusFeesScHedule (AdmissionNo INTEGER, MonthId INTEGER, Amount DOUBLE);
CREATE TABLE unStudentBusFeesLess (AdmissionNo INTEGER, MonthId INTEGER, Amount DOUBLE);
CREATE TABLE unBusFineSetting (SettingId INTEGER PRIMARY KEY, CourseId INTEGER, MonthId INTEGER);
CREATE TABLE unBusFineSettingDet (SettingId INTEGER, FineDate DATETIME, Amount DOUBLE);
CREATE TABLE unBusFeesCollection (BillNoId INTEGER PRIMARY KEY, BillNo TEXT COLLATE NOCASE, BillNoSeries INTEGER, ColDate DATETIME,
  AdmissionNo INTEGER, BusStopId INTEGER, Fine DOUBLE, Discount DOUBLE, AmtPaid DOUBLE, Balance DOUBLE, UserId INTEGER,
  Remarks TEXT COLLATE NOCASE, Advance TEXT COLLATE NOCASE, BouncedCheque TEXT COLLATE NOCASE, ByCheque TEXT COLLATE NOCASE,
  Cancelled TEXT COLLATE NOCASE, IsBBPS BOOLEAN DEFAULT 0, BBPSGatewayId INTEGER, TELVILIOOnlineId TEXT COLLATE NOCASE);
CREATE TABLE unBusFeesCollectionDet (BillNoId INTEGER, MonthId INTEGER, Amount DOUBLE);
CREATE TABLE unBusFeesBillNo (BillNo TEXT COLLATE NOCASE PRIMARY KEY);
CREATE TABLE unBusFeesCollectionDelete (BillNo TEXT COLLATE NOCASE, AdmissionNo INTEGER);
CREATE TABLE unBusAdvanceSettled (BusSettledId INTEGER PRIMARY KEY, AdmissionNo INTEGER, BusStopId INTEGER);
CREATE TABLE unBusAdvanceSettledDet (BusSettledId INTEGER, MonthId INTEGER, Amount DOUBLE);
CREATE TABLE unTempBusFeesCollection (BillNoSeries INTEGER, ByCheque TEXT COLLATE NOCASE);
CREATE TABLE unStaffBusFeesCollection (BillNoSeries INTEGER, ByCheque TEXT COLLATE NOCASE);
