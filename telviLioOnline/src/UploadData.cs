/*
 * Maps each public operation to one portal call and moves data between the portal and the
 * program's local folders. Upload methods read a local file, or every file in a photo folder,
 * inside a body builder that Call runs. Confirm and check methods post only the properties, and
 * download methods hand Call a step that writes the answer out. Call clears and then sets the
 * three output properties, so callers set the inputs first and read onlineResponse, responseStatus
 * or fileNames after the call returns.
 */
namespace telviLioOnline {
    using System;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Runtime.InteropServices;
    using System.Text;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    /// <summary>
    /// Talks to the telviLio Online portal: each operation is one POST of the set properties
    /// (and any file, base64) as JSON to baseAddress + "api/" + operation name. Returns 1 on an
    /// HTTP 2xx answer and 0 otherwise; onlineResponse holds the answer text (for downloads the
    /// name of the file written), or the error message when no answer came.
    /// Local folders are the program's C:\LORRATRA\... and C:\SCPRN\... ones, written with '/'
    /// so that they resolve alike on Windows and under Mono (with or without MONO_IOMAP).
    /// </summary>
    [ComVisible(true)]
    [Guid("6B0E3C71-52D4-4E8A-9F1B-2A7C4D9E8F10")]
    [ClassInterface(ClassInterfaceType.None)]
    public class UploadData : iUploadData {
        /// <summary>
        /// Every public property except the three outputs goes into each request body under its own
        /// name; a property left null is omitted.
        /// </summary>
        public string schoolId { get; set; }
        /// <summary>
        /// Being an int, it is always sent, as 0 when unset; it also names the local upload,
        /// download and photo folders.
        /// </summary>
        public int installationId { get; set; }
        public string academicYear { get; set; }
        public string bucketName { get; set; }
        public string baseAddress { get; set; }
        public string fileName { get; set; }
        public string fileActionKey { get; set; }
        public string fromDate { get; set; }
        public string toDate { get; set; }
        public string markUploadedId { get; set; }
        /// <summary>
        /// Removed from the request body along with responseStatus and fileNames, so an earlier
        /// answer is never posted back.
        /// </summary>
        public string onlineResponse { get; set; } = "";
        /// <summary>
        /// The HTTP status as decimal text, for example "403"; it stays "" when no answer arrived.
        /// </summary>
        public string responseStatus { get; set; } = "";
        public string offlineUploadedIds { get; set; }
        public string batchId { get; set; }
        public string password { get; set; }
        public string studentIds { get; set; }
        public string dataPath { get; set; }
        /// <summary>
        /// Value-type properties such as this flag and the int ids are always sent, because
        /// NullValueHandling.Ignore drops only nulls.
        /// </summary>
        public bool IsAutomaticsync { get; set; }
        public string courseDomainId { get; set; }
        public int partId { get; set; }
        public int termId { get; set; }
        public int courseId { get; set; }
        public int stageId { get; set; }
        public int assessmentTypeId { get; set; }
        public string assessmentType { get; set; }
        public bool isNewUpload { get; set; }
        public string feeCollectionIds { get; set; }
        public string tabulationTypeCode { get; set; }
        public string jsonFileName { get; set; }
        /// <summary>
        /// Only DownloadDirectory fills this.
        /// </summary>
        public string[] fileNames { get; set; } = new string[0];

        /// <summary>
        /// With installationId 42 this gives "C:/LORRATRA/TOWEB/ESSONLINE/UPLOADS/42/"; the callers
        /// append fileName or a subfolder plus jsonFileName to it.
        /// </summary>
        string Uploads => "C:/LORRATRA/TOWEB/ESSONLINE/UPLOADS/" + installationId + "/";
        string Downloads => "C:/LORRATRA/TOWEB/ESSONLINE/DOWNLOADS/" + installationId + "/";

        public int UploadSchoolData() => SendFile("UploadSchoolData", Uploads + fileName);
        public int UploadFeesSummaryAutosync() => SendFile("UploadFeesSummaryAutosync", Uploads + fileName);
        /// <summary>
        /// These three read jsonFileName, while fileName is still sent as an ordinary property.
        /// </summary>
        public int UploadUASReportCards() => SendFile("UploadUASReportCards", Uploads + "UAS/JSON_REPORTCARDS/" + jsonFileName);
        public int UploadUASMarkSheets() => SendFile("UploadUASMarkSheets", Uploads + "UAS/JSON_MARKSHEETS/" + jsonFileName);
        public int UploadHPCReportCards() => SendFile("UploadHPCReportCards", Uploads + "HPC/JSON_REPORTCARDS/" + jsonFileName);
        /// <summary>
        /// The kind string is the subfolder under PHOTO whose files are sent.
        /// </summary>
        public int UploadStudentPhoto() => SendPhotos("UploadStudentPhoto", "STUDENT");
        public int UploadFatherPhoto() => SendPhotos("UploadFatherPhoto", "FATHER");
        public int UploadMotherPhoto() => SendPhotos("UploadMotherPhoto", "MOTHER");
        public int UploadGuardianPhoto() => SendPhotos("UploadGuardianPhoto", "GUARDIAN");
        public int UploadStaffPhoto() => SendPhotos("UploadStaffPhoto", "STAFF");
        /// <summary>
        /// No extra body and no success step, so a plain-text answer such as a 2xx text reply is
        /// fine here.
        /// </summary>
        public int IsAuthenticatedUser() => Call("IsAuthenticatedUser");
        public int ValidFeesUploadToTelvilioOnline() => Call("ValidFeesUploadToTelvilioOnline");
        public int ConfirmFees() => Call("ConfirmFees");
        public int ConfirmAttendance() => Call("ConfirmAttendance");
        public int ConfirmDownloadStudentData() => Call("ConfirmDownloadStudentData");
        public int ConfirmMarkEntry() => Call("ConfirmMarkEntry");
        public int DeleteMarkEntry() => Call("DeleteMarkEntry");
        public int ConfirmFeedback() => Call("ConfirmFeedback");
        public int confirmActivityDetailsUpload() => Call("confirmActivityDetailsUpload");
        /// <summary>
        /// Only the exact key DOWNLOAD_BUSFEES selects BusFees; any other key, null included,
        /// writes to GeneralFees.
        /// </summary>
        public int DownloadFees() => Download("DownloadFees", fileActionKey == "DOWNLOAD_BUSFEES" ? "FEES/BusFees/" : "FEES/GeneralFees/");
        public int DownloadAttendance() => Download("DownloadAttendance", "ATTENDANCE/");
        public int DownloadStudentData() => Download("DownloadStudentData", "STUDENTS/DATA/");
        public int DownloadMarks() => Download("DownloadMarks", "MARKS/");
        public int DownloadRemarks() => Download("DownloadRemarks", "REMARKS/");

        /// <summary>Writes each pending photo into dataPath under the name the portal gives.</summary>
        public int DownloadDirectory() {
            // Cleared first so that a failed call leaves an empty list rather than the previous
            // call's names.
            fileNames = new string[0];
            return Call("DownloadDirectory", null, answer => {
                // Backslashes become '/' and exactly one trailing '/' is kept, so "C:\X\Photo\"
                // and "C:\X\Photo" both give "C:/X/Photo/". A null dataPath throws here, after the
                // portal has answered, and Call turns that into 0 with the exception message.
                string folder = dataPath.Replace('\\', '/').TrimEnd('/') + "/";
                Directory.CreateDirectory(folder);
                var files = (JObject)answer["files"];
                // Only the last segment of each returned name is used, so every photo is written
                // directly into the folder.
                foreach (var f in files.Properties())
                    File.WriteAllBytes(folder + Path.GetFileName(f.Name), Convert.FromBase64String((string)f.Value));
                fileNames = files.Properties().Select(f => f.Name).ToArray();
                // Replaces the raw JSON answer with the comma-joined names, for example "17,18".
                onlineResponse = string.Join(",", fileNames);
            });
        }

        /// <summary>
        /// The file is read inside the builder, which runs inside Call's try, so a missing file
        /// returns 0 with the exception message before anything is sent. Only the bare file name
        /// goes up as "name".
        /// </summary>
        int SendFile(string operation, string path) => Call(operation, () =>
            new JObject { ["name"] = Path.GetFileName(path), ["file"] = Convert.ToBase64String(File.ReadAllBytes(path)) });

        /// <summary>
        /// Sends every file in the kind's folder, keyed by file name; an empty folder sends an
        /// empty "files" object, and a missing folder throws and is reported by Call.
        /// </summary>
        int SendPhotos(string operation, string kind) => Call(operation, () => {
            var files = new JObject();
            foreach (var f in new DirectoryInfo("C:/SCPRN/TOWEB/ESSONLINE/UPLOADS/" + installationId + "/PHOTO/" + kind + "/").GetFiles())
                files[f.Name] = Convert.ToBase64String(File.ReadAllBytes(f.FullName));
            return new JObject { ["files"] = files };
        });

        /// <summary>The portal answers a download with {"fileName":..,"content":..}; the file goes into DOWNLOADS\sub.</summary>
        int Download(string operation, string sub) {
            return Call(operation, null, answer => {
                // Only the last segment of the returned name is kept, so the file lands directly
                // in Downloads + sub.
                string name = Path.GetFileName((string)answer["fileName"]);
                Directory.CreateDirectory(Downloads + sub);
                File.WriteAllText(Downloads + sub + name, (string)answer["content"]);
                // The bare name is what a later confirm call passes back as fileName.
                onlineResponse = name;
            });
        }

        /// <summary>
        /// Builds the body, posts it, reads the answer whatever its status, and runs onSuccess only
        /// for a 2xx answer.
        /// </summary>
        int Call(string operation, Func<JObject> extra = null, Action<JObject> onSuccess = null) {
            onlineResponse = "";
            responseStatus = "";
            try {
                // Only public properties are serialized, so the private Uploads and Downloads
                // paths are not sent.
                var body = JObject.FromObject(this, JsonSerializer.Create(new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore }));
                foreach (var output in new[] { "onlineResponse", "responseStatus", "fileNames" }) body.Remove(output);
                // The extra keys are added to the property keys; because the builder runs here, a
                // failure while reading local files stops the call before any request is made.
                if (extra != null) body.Merge(extra());
                var request = (HttpWebRequest)WebRequest.Create(baseAddress.TrimEnd('/') + "/api/" + operation);
                request.Method = "POST";
                request.ContentType = "application/json; charset=utf-8";
                byte[] data = Encoding.UTF8.GetBytes(body.ToString(Formatting.None));
                using (var stream = request.GetRequestStream()) stream.Write(data, 0, data.Length);
                HttpWebResponse response;
                try {
                    // GetResponse throws for non-2xx statuses. The filter keeps those answers so
                    // their body and status are still read, while failures with no response, such
                    // as a refused connection, fall through to the outer catch.
                    response = (HttpWebResponse)request.GetResponse();
                } catch (WebException ex) when (ex.Response != null) {
                    response = (HttpWebResponse)ex.Response;
                }
                using (response)
                using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8)) {
                    onlineResponse = reader.ReadToEnd();
                    int status = (int)response.StatusCode;
                    responseStatus = status.ToString();
                    // An error answer returns here with its body left in onlineResponse and
                    // onSuccess not run.
                    if (status < 200 || status > 299) return 0;
                }
                // When onSuccess is null the ?. skips the whole call, including the parse, so a
                // non-JSON success answer does no harm.
                onSuccess?.Invoke(JObject.Parse(onlineResponse));
                return 1;
            } catch (Exception ex) {
                // The message replaces any answer text; when the failure happens in onSuccess,
                // responseStatus still holds the 2xx status even though 0 is returned.
                onlineResponse = ex.Message;
                return 0;
            }
        }
    }
}
