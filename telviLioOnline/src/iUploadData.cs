/*
 * Declares a COM-visible dual interface that groups many settable properties for school, year,
 * date, course and assessment values with parameterless operations that each return an int.
 * Because the operations take no arguments, the only inputs a COM caller can give through this
 * interface are the property values, set before a call.
 */
namespace telviLioOnline {
    using System;
    using System.Runtime.InteropServices;


    /// <summary>
    /// The fixed GUID keeps the interface identity stable for registered COM clients. Dual binding
    /// exposes members both through IDispatch and through the vtable, so reordering or inserting
    /// members shifts slots and breaks early-bound clients.
    /// </summary>
    [Guid("CF4EFB82-6EE1-4A84-9CA9-07B135888B68")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface iUploadData {
        string schoolId { get; set; }
        int installationId { get; set; }
        string academicYear { get; set; }
        string bucketName { get; set; }
        string baseAddress { get; set; }
        string fileName { get; set; }
        string fileActionKey { get; set; }
        /// <summary>
        /// The dates are plain strings, so the interface enforces no format.
        /// </summary>
        string fromDate { get; set; }
        string toDate { get; set; }
        string markUploadedId { get; set; }
        string onlineResponse { get; set; }
        string responseStatus { get; set; }
        string offlineUploadedIds { get; set; }
        string batchId { get; set; }
        string password { get; set; }
        string studentIds { get; set; }
        string dataPath { get; set; }
        bool IsAutomaticsync { get; set; }
        string courseDomainId { get; set; }
        int partId { get; set; }
        int termId { get; set; }
        int courseId { get; set; }
        int stageId { get; set; }
        int assessmentTypeId { get; set; }
        string assessmentType { get; set; }
        bool isNewUpload { get; set; }
        /// <summary>
        /// The meaning of each returned int is defined only by the implementing class.
        /// </summary>
        int UploadSchoolData();
        int DownloadStudentData();
        int ConfirmDownloadStudentData();
        int DownloadDirectory();
        int UploadStudentPhoto();
        int UploadFatherPhoto();
        int UploadMotherPhoto();
        int UploadGuardianPhoto();
        int UploadStaffPhoto();
        int UploadUASReportCards();
        int DownloadAttendance();
        int ConfirmAttendance();
        int DeleteMarkEntry();
        int ConfirmMarkEntry();
        int UploadUASMarkSheets();
        int DownloadRemarks();
        int UploadHPCReportCards();
        int ConfirmFeedback();
        int confirmActivityDetailsUpload();
        int DownloadFees();
        int ConfirmFees();
        int ValidFeesUploadToTelvilioOnline();
    }
}
