/*
 * Runs UploadData over HTTP against the portal started by tests/run and checks both the return
 * codes and the portal's state folder. Each test takes a fresh school id and installation id from
 * Portal.Client, so the tests share no portal or local state. Portal data waiting for download is
 * seeded by writing pending JSON straight into the state folder, and program input is written at
 * the program's Windows paths. Most download tests go through download, confirm and download
 * again, to show that confirmed items are no longer offered and that the confirm call answers 0
 * once nothing matches.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json.Linq;
using telviLioOnline;
using Xunit;

// Each test runs UploadData against the portal stand-in started by tests/run (PORTAL_URL,
// PORTAL_STATE), as a school of its own, with local files at the program's Windows paths
// (run with MONO_IOMAP=all).
static class Portal {
    /// <summary>
    /// Seeds from TickCount so separate runs tend to use different local folders. Abs is applied
    /// after the modulo because TickCount can be negative, and the result is scaled by 10. For
    /// example, 1234567 gives 34567, then 345670, so the first client gets 345671.
    /// Interlocked.Increment keeps the ids distinct when tests run in parallel.
    /// </summary>
    static int lastInstallation = Math.Abs(Environment.TickCount % 100000) * 10;
    const string Root = @"C:\LORRATRA\TOWEB\ESSONLINE\";

    /// <summary>
    /// Tests that expect success with the default "secret" need the portal to have been started
    /// with that --Password.
    /// </summary>
    public static UploadData Client(string password = "secret") => new UploadData {
        schoolId = "TESTSCHOOL" + Guid.NewGuid().ToString("N"),
        installationId = Interlocked.Increment(ref lastInstallation),
        academicYear = "2024-2025",
        baseAddress = Environment.GetEnvironmentVariable("PORTAL_URL") ?? "http://127.0.0.1:5080/",
        bucketName = "bucket",
        password = password
    };

    /// <summary>
    /// Path.Combine throws if PORTAL_STATE is unset, because one element is then null.
    /// </summary>
    public static string State(UploadData u, params string[] parts) =>
        Path.Combine(new[] { Environment.GetEnvironmentVariable("PORTAL_STATE"), u.schoolId }.Concat(parts).ToArray());

    /// <summary>
    /// Replaces the whole pending file for that kind, so seeding twice keeps only the second list.
    /// </summary>
    public static void Pending(UploadData u, string kind, string json) {
        Directory.CreateDirectory(State(u, "pending"));
        File.WriteAllText(State(u, "pending", kind + ".json"), json);
    }

    // The program makes its folders with FileIO.FileSystem.CreateDirectory, which IOMAP maps;
    // Directory.CreateDirectory needs '/'.
    public static void Write(string folder, string name, string text) {
        // Only the directory call gets '/', while the file write keeps the backslash path and
        // depends on MONO_IOMAP to map it.
        Directory.CreateDirectory(folder.Replace('\\', '/'));
        File.WriteAllText(folder + name, text);
    }

    /// <summary>
    /// Mirrors UploadData.Uploads with backslashes, ending in a separator so a name can be appended
    /// directly.
    /// </summary>
    public static string Uploads(UploadData u) => Root + @"UPLOADS\" + u.installationId + @"\";
    /// <summary>
    /// Reads the file whose name the last successful download left in onlineResponse, so it is only
    /// meaningful right after such a call.
    /// </summary>
    public static JArray Downloaded(UploadData u, string sub) =>
        JArray.Parse(File.ReadAllText(Root + @"DOWNLOADS\" + u.installationId + @"\" + sub + @"\" + u.onlineResponse));
}

public class UploadTests {
    /// <summary>
    /// The portal matches OfflineStaffId and Email by pattern and does not parse this text as JSON,
    /// so the unquoted id and the bare False are stored as given.
    /// </summary>
    static string Staff(int id, string email) => "[{\"OfflineStaffId\":" + id + ",\"Name\":\"A\",\"Email\":\"" + email + "\",\"TerminationStatus\": False}]";

    [Fact]
    public void SchoolDataIsKeptAndAStaffEmailBelongsToOneStaff() {
        var u = Portal.Client();
        Portal.Write(Portal.Uploads(u), "s1.json", Staff(1011, "ann@school.in"));
        Portal.Write(Portal.Uploads(u), "s2.json", Staff(1012, "Ann@school.in"));
        Portal.Write(Portal.Uploads(u), "s3.json", Staff(1011, "ann@school.in"));
        u.fileActionKey = "STAFF_INSERT"; u.fileName = "s1.json";
        Assert.Equal(1, u.UploadSchoolData());
        // A staff file is stored byte for byte under uploads/<fileActionKey>/<name>.
        Assert.Equal(Staff(1011, "ann@school.in"), File.ReadAllText(Portal.State(u, "uploads", "STAFF_INSERT", "s1.json")));

        u.fileName = "s2.json";
        // The 409 answer makes Call return 0, and its JSON body stays in onlineResponse.
        Assert.Equal(0, u.UploadSchoolData());
        Assert.Contains("Email already exists.", u.onlineResponse);

        u.fileActionKey = "STAFF_UPDATE"; u.fileName = "s3.json";
        // A different STAFF_ key still goes through the same staff.json check, since the portal
        // tests only the STAFF_ prefix.
        Assert.Equal(1, u.UploadSchoolData());
    }

    [Fact]
    public void OtherFilesGoUpFromTheirFolders() {
        var u = Portal.Client();
        Portal.Write(Portal.Uploads(u), "fees.json", "[1]");
        Portal.Write(Portal.Uploads(u) + @"UAS\JSON_REPORTCARDS\", "rc.json", "[2]");
        Portal.Write(Portal.Uploads(u) + @"UAS\JSON_MARKSHEETS\", "ms.json", "[3]");
        Portal.Write(Portal.Uploads(u) + @"HPC\JSON_REPORTCARDS\", "hpc.json", "[4]");
        // An empty key is sent but counts as unset at the portal, so the folder is the operation
        // name.
        u.fileActionKey = ""; u.fileName = "fees.json";
        Assert.Equal(1, u.UploadFeesSummaryAutosync());
        u.fileActionKey = "UAS_REPORT_CARDS"; u.jsonFileName = "rc.json";
        Assert.Equal(1, u.UploadUASReportCards());
        // A null key is left out of the body entirely, with the same result as an empty one.
        u.fileActionKey = null; u.jsonFileName = "ms.json";
        Assert.Equal(1, u.UploadUASMarkSheets());
        u.jsonFileName = "hpc.json";
        Assert.Equal(1, u.UploadHPCReportCards());
        Assert.Equal("[1]", File.ReadAllText(Portal.State(u, "uploads", "UploadFeesSummaryAutosync", "fees.json")));
        Assert.Equal("[2]", File.ReadAllText(Portal.State(u, "uploads", "UAS_REPORT_CARDS", "rc.json")));
        Assert.Equal("[3]", File.ReadAllText(Portal.State(u, "uploads", "UploadUASMarkSheets", "ms.json")));
        Assert.Equal("[4]", File.ReadAllText(Portal.State(u, "uploads", "UploadHPCReportCards", "hpc.json")));
    }

    [Fact]
    public void AMissingLocalFileFailsWithItsMessage() {
        var u = Portal.Client();
        u.fileActionKey = "MASTER_INSERT"; u.fileName = "none.json";
        Assert.Equal(0, u.UploadSchoolData());
        Assert.Contains("none.json", u.onlineResponse);
    }

    [Fact]
    public void PhotosGoUpFromEachKindsFolder() {
        var u = Portal.Client();
        // A null password is left out of the body, and the portal checks the password only when
        // one is present (except for IsAuthenticatedUser).
        u.password = null;
        var kinds = new (string, Func<int>)[] {
            ("STUDENT", u.UploadStudentPhoto), ("FATHER", u.UploadFatherPhoto), ("MOTHER", u.UploadMotherPhoto),
            ("GUARDIAN", u.UploadGuardianPhoto), ("STAFF", u.UploadStaffPhoto) };
        foreach (var (kind, upload) in kinds) {
            string folder = @"C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" + u.installationId + @"\PHOTO\" + kind + @"\";
            // Two photos per kind, named installation id plus a number; the second one's text ends
            // in "6" so its content can be told apart.
            Portal.Write(folder, u.installationId + "5.jpeg", kind);
            Portal.Write(folder, u.installationId + "6.jpeg", kind + "6");
            Assert.Equal(1, upload());
            Assert.Equal(kind + "6", File.ReadAllText(Portal.State(u, "photos", kind, u.installationId + "6.jpeg")));
            // Exactly two files per kind shows that each operation sent only its own folder and
            // that the portal filed the photos under that kind.
            Assert.Equal(2, Directory.GetFiles(Portal.State(u, "photos", kind)).Length);
        }
    }
}

public class AuthenticationTests {
    [Fact]
    public void TheRightPasswordPassesAndAWrongOneGives403() {
        var u = Portal.Client();
        // The key plays no part in authentication; it is just sent along.
        u.fileActionKey = "PHOTO_UPLOAD";
        Assert.Equal(1, u.IsAuthenticatedUser());

        // A wrong password makes the portal answer 403 with a JSON error, which Call leaves in
        // onlineResponse.
        u.password = "wrong";
        Assert.Equal(0, u.IsAuthenticatedUser());
        var answer = JObject.Parse(u.onlineResponse);
        Assert.Equal("403", (string)answer["statusCode"]);
        Assert.Equal("Unauthorized", (string)answer["content"]);
        Assert.Equal("Invalid password", (string)answer["description"]);

        // Pending data exists, yet the download fails on the password before the portal reads it,
        // and no local file is written because onSuccess does not run.
        Portal.Pending(u, "students", "[{\"OfflineStudentId\":\"11\"}]");
        Assert.Equal(0, u.DownloadStudentData());
        Assert.Contains("\"statusCode\":403", u.onlineResponse);
    }

    [Fact]
    public void AnUnreachablePortalGivesAMessage() {
        var u = Portal.Client();
        // Nothing is expected to listen on port 1, so the WebException has no response and its
        // message is what onlineResponse ends up holding.
        u.baseAddress = "http://127.0.0.1:1/";
        Assert.Equal(0, u.IsAuthenticatedUser());
        Assert.NotEqual("", u.onlineResponse);
    }
}

public class MarkEntryTests {
    /// <summary>
    /// Uploads a marks file and takes the batch number from the answer's "content" as batchId.
    /// Batches are numbered by the count of existing .state files plus one, so a fresh school's
    /// first upload gets "1".
    /// </summary>
    static UploadData Uploaded(string key, string entries, out string batch) {
        var u = Portal.Client();
        Portal.Write(Portal.Uploads(u), "m.json", entries);
        u.fileActionKey = key; u.fileName = "m.json"; u.isNewUpload = true;
        Assert.Equal(1, u.UploadSchoolData());
        batch = (string)JObject.Parse(u.onlineResponse)["content"];
        u.batchId = batch;
        u.tabulationTypeCode = "UAS";
        return u;
    }

    [Fact]
    public void ConfirmAnswersByTheBatchState() {
        var u = Uploaded("MARK_ENTRY", "[{\"OfflineUploadId\":1015,\"TabulationTypeCode\":\"UAS\"}]", out string batch);
        string state = Portal.State(u, "batches", batch + ".state");
        // Written directly, as a tester would, to steer what the portal answers.
        File.WriteAllText(state, "PROCESSING");
        Assert.Equal(0, u.ConfirmMarkEntry());
        Assert.Contains("MarkEntry Upload not completed...", u.onlineResponse);

        File.WriteAllText(state, "EXPIRED");
        Assert.Equal(0, u.ConfirmMarkEntry());
        Assert.Contains("MarkEntry upload Expired...", u.onlineResponse);
        // An expired batch answers 410 with its own description, not the generic "Failed: " one.
        Assert.DoesNotContain("Failed", u.onlineResponse);

        File.WriteAllText(state, "COMPLETED");
        Assert.Equal(1, u.ConfirmMarkEntry());
        Assert.Contains("MarkEntry upload completed...", u.onlineResponse);
        // A COMPLETED batch is rewritten as CONFIRMED when confirmed.
        Assert.Equal("CONFIRMED", File.ReadAllText(state));

        // The password is checked before the batch file is read, so even a confirmed batch is
        // refused.
        u.password = "wrong";
        Assert.Equal(0, u.ConfirmMarkEntry());
        Assert.Contains("Invalid password", u.onlineResponse);
    }

    [Fact]
    public void AnUploadWithoutEntriesFails() {
        // The key starts with MARK_ENTRY and "[]" holds no OfflineUploadId, so the batch state
        // becomes "FAILED No mark entries in the file". Confirm then answers 422 with the text
        // after the first space as its content.
        var u = Uploaded("MARK_ENTRY_NEW", "[]", out _);
        Assert.Equal(0, u.ConfirmMarkEntry());
        var answer = JObject.Parse(u.onlineResponse);
        Assert.Contains("Failed", (string)answer["description"]);
        Assert.Equal("No mark entries in the file", (string)answer["content"]);
    }

    [Fact]
    public void ActivityDetailsUploadIsConfirmedByBatch() {
        // The key is not a MARK_ENTRY one, so the batch is COMPLETED even though the file holds no
        // OfflineUploadId.
        var u = Uploaded("ACTIVITY_DETAILS", "[{\"Activity\":1}]", out _);
        Assert.Equal(1, u.confirmActivityDetailsUpload());
        Assert.Contains("upload completed...", u.onlineResponse);
    }

    [Fact]
    public void DeleteRemovesTheUploadsThePortalHolds() {
        var u = Uploaded("MARK_ENTRY", "[{\"OfflineUploadId\":1015},{\"OfflineUploadId\":1016}]", out _);
        // 1015 is held in the batch and 1099 was never uploaded, so only 1015 is reported and
        // removed; 1016 stays.
        u.markUploadedId = "1015,1099";
        Assert.Equal(1, u.DeleteMarkEntry());
        Assert.Equal("1015", (string)JObject.Parse(u.onlineResponse)["uploadedId"]);

        // Neither id is held any longer, so the portal answers 404 "No Data".
        Assert.Equal(0, u.DeleteMarkEntry());
        Assert.Contains("No Data", u.onlineResponse);
    }

    [Fact]
    public void DownloadedMarksAreNotSentAgainOnceConfirmed() {
        var u = Portal.Client();
        // Two pending mark uploads, of which only 1015 is requested below.
        Portal.Pending(u, "marks", "[{\"OfflineUploadedId\":1015,\"EntryMethod\":\"Mark\",\"StudentMarkDetails\":[{\"OfflineStudentId\":1017,\"TeMark\":\"40\"}]}," +
            "{\"OfflineUploadedId\":1020,\"EntryMethod\":\"Grade\",\"StudentMarkDetails\":[]}]");
        u.fileActionKey = "DOWNLOAD_MARKS"; u.tabulationTypeCode = "STATE"; u.markUploadedId = "1015";
        Assert.Equal(1, u.DownloadMarks());
        var marks = Portal.Downloaded(u, "MARKS");
        Assert.Equal(1015, (int)marks.Single()["OfflineUploadedId"]);
        Assert.Equal("40", (string)marks[0]["StudentMarkDetails"][0]["TeMark"]);

        // A second client for the same school; its installation id differs but is not used by this
        // confirm, and its null password skips the check.
        var confirm = Portal.Client();
        confirm.schoolId = u.schoolId; confirm.password = null;
        confirm.fileActionKey = "MARK_ENTRY_DOWNLOAD"; confirm.offlineUploadedIds = "1015"; confirm.fileName = u.onlineResponse;
        // Passing the issued file name marks that download as confirmed and moves 1015 from
        // pending to confirmed.
        Assert.Equal(1, confirm.ConfirmMarkEntry());
        Assert.Contains("Synchronized", confirm.onlineResponse);
        // The issued file has been renamed to .confirmed, so the same name now counts as never
        // issued and gets a 404.
        Assert.Equal(0, confirm.ConfirmMarkEntry());

        // The marks download answers with a file even when nothing matches, so it returns 1 with
        // an empty list; 1020 was never requested.
        Assert.Equal(1, u.DownloadMarks());
        Assert.Empty(Portal.Downloaded(u, "MARKS"));
    }
}

public class FeesTests {
    /// <summary>
    /// One online payment; copies with F1 replaced give further payments.
    /// </summary>
    const string Payment = "{\"FeeCollectionId\":\"F1\",\"StudentId\":\"S1017\",\"InstallmentId\":\"I3\",\"Amount\":\"500\",\"BillDate\":\"2024-04-02\",\"IsBBPS\":false}";

    [Fact]
    public void PaymentsAreDownloadedUntilConfirmedAndBlockANewSchedule() {
        var u = Portal.Client();
        Portal.Pending(u, "generalfees", "[" + Payment + "," + Payment.Replace("F1", "F2") + "]");
        u.fileActionKey = "VALID_FEES_SCHEDULE";
        // Two undownloaded general payments make validation answer 409 "Validation failed: 2
        // online payments not downloaded", which contains "fail".
        Assert.Equal(0, u.ValidFeesUploadToTelvilioOnline());
        Assert.Contains("fail", u.onlineResponse);

        u.fileActionKey = "DOWNLOAD_GENERALFEES";
        Assert.Equal(1, u.DownloadFees());
        // Payments arrive in pending order.
        Assert.Equal(new[] { "F1", "F2" }, Portal.Downloaded(u, @"FEES\GeneralFees").Select(p => (string)p["FeeCollectionId"]));

        // The confirm names the issued file and both ids; with no password sent, the check is
        // skipped.
        u.fileName = u.onlineResponse; u.feeCollectionIds = "F1,F2"; u.password = null;
        Assert.Equal(1, u.ConfirmFees());
        u.password = "secret";
        // Both payments were moved out of pending, so the portal answers 404.
        Assert.Equal(0, u.DownloadFees());
        Assert.Contains("no fees details", u.onlineResponse);
        u.fileActionKey = "VALID_FEES_SCHEDULE";
        // With nothing pending, validation now passes.
        Assert.Equal(1, u.ValidFeesUploadToTelvilioOnline());
    }

    [Fact]
    public void BusFeesAndTheFeesModuleAreSeparate() {
        var u = Portal.Client();
        Portal.Pending(u, "busfees", "[" + Payment + "]");
        u.fileActionKey = "DOWNLOAD_BUSFEES";
        Assert.Equal(1, u.DownloadFees());
        Assert.Single(Portal.Downloaded(u, @"FEES\BusFees"));
        u.fileActionKey = "DOWNLOAD_GENERALFEES";
        // General and bus payments are held apart, and the general list is empty, so this answers
        // 404.
        Assert.Equal(0, u.DownloadFees());

        // A file name never issued is refused before any payment moves, so F1 stays pending and
        // the bus validation (key contains BUS) still fails.
        u.fileActionKey = "DOWNLOAD_BUSFEES"; u.feeCollectionIds = "F1"; u.fileName = "not-issued.json";
        Assert.Equal(0, u.ConfirmFees());
        u.fileActionKey = "VALID_BUS_SCHEDULE";
        Assert.Equal(0, u.ValidFeesUploadToTelvilioOnline());

        // The no-fees-module check comes before the pending count, so its message replaces the
        // validation failure.
        File.WriteAllText(Portal.State(u, "nofeesmodule"), "");
        Assert.Equal(0, u.ValidFeesUploadToTelvilioOnline());
        Assert.Contains("Fees Module is not taken!!", u.onlineResponse);
        Assert.DoesNotContain("fail", u.onlineResponse);
    }
}

public class AttendanceTests {
    /// <summary>
    /// One attendance day with a single absence in division 1012.
    /// </summary>
    static string Day(string date) => "{\"AttendanceDate\":\"" + date + "\",\"Divisions\":[{\"OfflineDivisionId\":1012,\"AbsentDetails\":[{\"StudentId\":1017,\"Forenoon\":\"A\",\"Afternoon\":\"P\"}]}]}";

    [Fact]
    public void AbsencesInTheRangeAreDownloadedUntilConfirmed() {
        var u = Portal.Client();
        // The second day carries a time part, and the portal compares only the first ten
        // characters, so it falls in the range; the third day lies after toDate.
        Portal.Pending(u, "attendance", "[" + Day("2024-04-01") + "," + Day("2024-04-02T00:00:00") + "," + Day("2024-04-05") + "]");
        u.fileActionKey = "DOWNLOAD_ATTENDANCE"; u.fromDate = "2024-04-01"; u.toDate = "2024-04-02";
        Assert.Equal(1, u.DownloadAttendance());
        var days = Portal.Downloaded(u, "ATTENDANCE");
        Assert.Equal(2, days.Count);
        Assert.Equal("A", (string)days[0]["Divisions"][0]["AbsentDetails"][0]["Forenoon"]);

        // The confirm must send the same range, because it moves exactly the pending days in that
        // range.
        var confirm = Portal.Client();
        confirm.schoolId = u.schoolId; confirm.password = null;
        confirm.fromDate = u.fromDate; confirm.toDate = u.toDate; confirm.fileName = u.onlineResponse;
        Assert.Equal(1, confirm.ConfirmAttendance());
        Assert.Equal(0, u.DownloadAttendance());
        Assert.Contains("No attendance details to download", u.onlineResponse);
        // With no file name the portal skips the issued-file check; the range is already
        // confirmed, so nothing moves and it answers 404.
        confirm.fileName = null;
        Assert.Equal(0, confirm.ConfirmAttendance());
        Assert.Contains("no student attendance details", confirm.onlineResponse);

        // Widening the range reaches the third day, which was never confirmed and so is still
        // pending.
        u.toDate = "2024-04-30";
        Assert.Equal(1, u.DownloadAttendance());
    }
}

public class StudentTests {
    [Fact]
    public void DetailsAreDownloadedUntilSynchronized() {
        var u = Portal.Client();
        // Ids are the installation id followed by the local id, here "17".
        Portal.Pending(u, "students", "[{\"OfflineStudentId\":\"" + u.installationId + "17\",\"GuardianName\":\"G\",\"MobileNo\":\"99\"}]");
        u.fileActionKey = "DOWNLOAD_STUDENT_DATA";
        Assert.Equal(1, u.DownloadStudentData());
        Assert.Equal("G", (string)Portal.Downloaded(u, @"STUDENTS\DATA").Single()["GuardianName"]);

        // Any key other than DOWNLOAD_STUDENT_PHOTO confirms student details; no fileName is set,
        // so no issued file is checked.
        u.fileActionKey = "CONFIRM_STUDENT_DATA"; u.studentIds = u.installationId + "17";
        Assert.Equal(1, u.ConfirmDownloadStudentData());
        Assert.Contains("Synchronized", u.onlineResponse);
        Assert.Equal(0, u.DownloadStudentData());
        Assert.Contains("no student details for updation", u.onlineResponse);
    }

    [Fact]
    public void PhotosAreWrittenByAdmissionNumberUntilSynchronized() {
        var u = Portal.Client();
        // Pending photos are named by bare admission numbers.
        Directory.CreateDirectory(Portal.State(u, "pending", "photos"));
        File.WriteAllText(Portal.State(u, "pending", "photos", "17"), "photo17");
        File.WriteAllText(Portal.State(u, "pending", "photos", "18"), "photo18");
        string folder = @"C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + u.installationId + @"\STUDENTS\Photo";
        // The backslash path is normalized by DownloadDirectory before the photos are written.
        u.fileActionKey = "DOWNLOAD_STUDENT_PHOTO"; u.dataPath = folder; u.password = null;
        Assert.Equal(1, u.DownloadDirectory());
        // Directory listing order is not fixed, so the names are sorted before comparing.
        Assert.Equal(new[] { "17", "18" }, u.fileNames.OrderBy(n => n));
        Assert.Equal("photo18", File.ReadAllText(folder + @"\18"));

        // With the photo key, each id is matched as installation id plus a photo's file name, so
        // both photos move to confirmed.
        u.studentIds = u.installationId + "17," + u.installationId + "18"; u.password = "secret";
        Assert.Equal(1, u.ConfirmDownloadStudentData());
        Assert.Contains("Synchronized", u.onlineResponse);
        // No photos are left, so the portal answers 404, and fileNames stays as the empty array
        // set at the start of the call.
        Assert.Equal(0, u.DownloadDirectory());
        Assert.Empty(u.fileNames);
    }
}

public class RemarksTests {
    [Fact]
    public void RemarksAreDownloadedUntilTheFeedbackIsConfirmed() {
        var u = Portal.Client();
        Portal.Pending(u, "remarks", "[{\"OfflineStudentId\":1017,\"Remark\":\"Good\"}]");
        Assert.Equal(1, u.DownloadRemarks());
        Assert.Equal("Good", (string)Portal.Downloaded(u, "REMARKS").Single()["Remark"]);
        // The feedback confirm reads the issued file and moves the pending remarks whose JSON text
        // equals an item in it, so the file name must be passed back.
        u.fileName = u.onlineResponse;
        Assert.Equal(1, u.ConfirmFeedback());
        Assert.Equal(0, u.DownloadRemarks());
    }
}
