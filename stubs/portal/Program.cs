// Stand-in for the telviLio Online portal, the server that telviLioOnline.UploadData talks to and
// that can't be had here. It keeps everything in files under its state folder and computes every
// answer from them.
//
// Start:  dotnet portal.dll --urls http://127.0.0.1:5080 --State <state folder> --Password <pw>
// Calls:  POST /api/<operation> with a JSON body of UploadData's properties; a file comes as
//         "name" + "file" (base64), photos as "files" {name: base64}. A call carrying "password"
//         (and IsAuthenticatedUser always) is refused with 403 and
//         {"statusCode":403,"description":"Invalid password","content":"Unauthorized"} unless it is
//         the --Password setting. Downloads answer {"fileName":..,"content":<JSON text>}.
//
// State folder: one folder per school, <State>/<schoolId>/, holding
//   uploads/<fileActionKey or operation>/<fileName>   every file received
//   photos/<STUDENT|FATHER|MOTHER|GUARDIAN|STAFF>/<file>  photos received
//   staff.json            {"<OfflineStaffId>":"<Email>"} from the staff files received; a staff file
//                         giving another staff's email is refused with "Email already exists."
//   batches/<n>.ids       one batch per file received: the OfflineUploadId values in it (comma list);
//                         DeleteMarkEntry removes ids from here ("No Data" when none of them is here)
//   batches/<n>.state     COMPLETED (set on receipt) or "FAILED <reason>" (a MARK_ENTRY file without
//                         entries). ConfirmMarkEntry with batchId answers by it: COMPLETED ->
//                         "MarkEntry upload completed..." and CONFIRMED; a tester may write PROCESSING
//                         ("MarkEntry Upload not completed..."), EXPIRED ("MarkEntry upload Expired...")
//                         or "FAILED <reason>" into it.
//   nofeesmodule          a tester creates this file when the school has no fees module
//                         (ValidFeesUploadToTelvilioOnline then answers "Fees Module is not taken!!")
//   pending/              data waiting for download, put here by a tester, in the program's formats:
//     attendance.json     [{"AttendanceDate":"yyyy-MM-dd","Divisions":[{"OfflineDivisionId":..,
//                           "AbsentDetails":[{"StudentId":..,"Forenoon":..,"Afternoon":..}]}]}]
//     generalfees.json    [{"FeeCollectionId":..,"StudentId":..,"InstallmentId":..,...}] (StudGeneralFeesList)
//     busfees.json        the same for bus fees (StudBusFeesList)
//     students.json       [{"OfflineStudentId":..,"GuardianName":..,"Address":..,"EmailId":..,"MobileNo":..}]
//     marks.json          [{"OfflineUploadedId":..,"EntryMethod":..,"EntryDate":..,"StudentMarkDetails":[..]}]
//     remarks.json        [any items]
//     photos/<admissionNo>  student photos (file named by the bare admission number)
//     Ids are as the program sends them: installation id followed by the local id; a photo is
//     confirmed as installation id + its file name.
//   confirmed/            what a confirm moved out of pending/ (same names)
//   transfers/<fileName>  each download file issued; renamed <fileName>.confirmed when a confirm
//                         names it (a confirm naming a file never issued is refused)
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;

var app = WebApplication.Create(args);
string state = app.Configuration["State"] ?? "portal-state", password = app.Configuration["Password"] ?? "";
object gate = new();

app.MapGet("/", () => "telviLio Online portal stand-in"); // the program's internet probe opens this
app.MapPost("/api/{op}", async (string op, HttpRequest http) => {
    var body = (await JsonNode.ParseAsync(http.Body))?.AsObject() ?? new JsonObject();
    lock (gate) return Handle(op, body);
});
app.Run();

IResult Handle(string op, JsonObject b) {
    string S(JsonNode? n, string key) => n?[key]?.ToString() ?? "";
    string[] List(string key) => S(b, key).Split(',', StringSplitOptions.TrimEntries | StringSplitOptions.RemoveEmptyEntries);
    IResult Text(int code, string text) => Results.Text(text, "text/plain", Encoding.UTF8, code);
    IResult Error(int code, string description, string content) =>
        Results.Json(new { statusCode = code, description, content }, statusCode: code);

    if (S(b, "schoolId") == "") return Text(400, "schoolId missing");
    if ((b["password"] != null || op == "IsAuthenticatedUser") && S(b, "password") != password)
        return Error(403, "Invalid password", "Unauthorized");
    string dir = Path.Combine(state, Path.GetFileName(S(b, "schoolId"))), inst = S(b, "installationId"), key = S(b, "fileActionKey");
    string At(params string[] parts) { var p = Path.Combine([dir, .. parts]); Directory.CreateDirectory(Path.GetDirectoryName(p)!); return p; }
    JsonArray Read(string p) => File.Exists(p) ? JsonNode.Parse(File.ReadAllText(p))!.AsArray() : [];
    JsonArray Pending(string kind, Func<JsonNode, bool>? match = null) =>
        [.. Read(At("pending", kind + ".json")).Where(i => match == null || match(i!)).Select(i => i!.DeepClone())];

    // Moves the pending items that match into confirmed/.
    int Take(string kind, Func<JsonNode, bool> match) {
        string p = At("pending", kind + ".json"), c = At("confirmed", kind + ".json");
        JsonArray pending = Read(p), done = Read(c);
        var hit = pending.Where(i => match(i!)).ToList();
        foreach (var i in hit) { pending.Remove(i); done.Add(i); }
        if (hit.Count > 0) { File.WriteAllText(p, pending.ToJsonString()); File.WriteAllText(c, done.ToJsonString()); }
        return hit.Count;
    }

    IResult Issue(string kind, JsonArray items) {
        string name = $"{kind}_{DateTime.Now:yyyyMMddHHmmssfff}.json", content = items.ToJsonString();
        File.WriteAllText(At("transfers", name), content);
        return Results.Json(new { fileName = name, content });
    }

    IResult Confirm(Func<string, int> take, string none, string done) {
        string f = Path.GetFileName(S(b, "fileName")), t = At("transfers", f);
        if (f != "" && !File.Exists(t)) return Text(404, "No such download: " + f);
        int n = take(t);
        if (n == 0) return Text(404, none);
        if (f != "") File.Move(t, t + ".confirmed", true);
        return Text(200, string.Format(done, n));
    }

    IResult ConfirmBatch(string what) {
        string p = At("batches", Path.GetFileName(S(b, "batchId")) + ".state");
        if (!File.Exists(p)) return Error(404, "Failed: ", "no upload batch " + S(b, "batchId"));
        string[] st = File.ReadAllText(p).Trim().Split(' ', 2);
        switch (st[0]) {
            case "COMPLETED": case "CONFIRMED":
                File.WriteAllText(p, "CONFIRMED");
                return Results.Json(new { description = what + " upload completed...", content = S(b, "batchId") });
            case "PROCESSING": return Error(409, what + " Upload not completed...", S(b, "batchId"));
            case "EXPIRED": return Error(410, what + " upload Expired...", S(b, "batchId"));
            default: return Error(422, "Failed: ", st.Length > 1 ? st[1] : st[0]);
        }
    }

    bool InRange(JsonNode i) {
        string d = S(i, "AttendanceDate");
        d = d.Length > 10 ? d[..10] : d;
        return string.CompareOrdinal(d, S(b, "fromDate")) >= 0 && string.CompareOrdinal(d, S(b, "toDate")) <= 0;
    }

    switch (op) {
        case "UploadSchoolData": case "UploadFeesSummaryAutosync": case "UploadUASReportCards":
        case "UploadUASMarkSheets": case "UploadHPCReportCards": {
            string name = Path.GetFileName(S(b, "name")), folder = key == "" ? op : key;
            if (name == "") return Text(400, "No file");
            string text = Encoding.UTF8.GetString(Convert.FromBase64String(S(b, "file")));
            if (folder.StartsWith("STAFF_")) {
                string sp = At("staff.json");
                var emails = File.Exists(sp) ? JsonNode.Parse(File.ReadAllText(sp))!.AsObject() : [];
                foreach (Match m in Regex.Matches(text, "\"OfflineStaffId\"\\s*:\\s*\"?([^,\"}\\s]+)[\\s\\S]*?\"Email\"\\s*:\\s*\"([^\"]*)\"")) {
                    string id = m.Groups[1].Value, email = m.Groups[2].Value;
                    if (email != "" && emails.Any(e => e.Key != id && string.Equals(e.Value?.ToString(), email, StringComparison.OrdinalIgnoreCase)))
                        return Error(409, "Email already exists.", email);
                    emails[id] = email;
                }
                File.WriteAllText(sp, emails.ToJsonString());
            }
            File.WriteAllText(At("uploads", folder, name), text);
            var ids = Regex.Matches(text, "\"OfflineUploadId\"\\s*:\\s*\"?(\\w+)").Select(m => m.Groups[1].Value).ToList();
            string batch = (Directory.GetFiles(Path.GetDirectoryName(At("batches", "x"))!, "*.state").Length + 1).ToString();
            File.WriteAllText(At("batches", batch + ".ids"), string.Join(",", ids));
            File.WriteAllText(At("batches", batch + ".state"),
                folder.StartsWith("MARK_ENTRY") && ids.Count == 0 ? "FAILED No mark entries in the file" : "COMPLETED");
            return Results.Json(new { description = name + " uploaded", content = batch });
        }
        case "UploadStudentPhoto": case "UploadFatherPhoto": case "UploadMotherPhoto":
        case "UploadGuardianPhoto": case "UploadStaffPhoto": {
            var files = b["files"]?.AsObject() ?? [];
            if (files.Count == 0) return Error(400, "No photos to upload", "");
            foreach (var f in files)
                File.WriteAllBytes(At("photos", op[6..^5].ToUpperInvariant(), Path.GetFileName(f.Key)), Convert.FromBase64String(f.Value!.ToString()));
            return Text(200, files.Count + " photos uploaded");
        }
        case "IsAuthenticatedUser":
            return Text(200, "Authenticated");
        case "ValidFeesUploadToTelvilioOnline": {
            if (File.Exists(At("nofeesmodule"))) return Text(400, "Fees Module is not taken!!");
            int n = Pending(key.Contains("BUS") ? "busfees" : "generalfees").Count;
            return n > 0 ? Text(409, $"Validation failed: {n} online payments not downloaded") : Text(200, "Valid");
        }
        case "DownloadFees": {
            bool bus = key == "DOWNLOAD_BUSFEES";
            var items = Pending(bus ? "busfees" : "generalfees");
            return items.Count == 0 ? Text(404, bus ? "no bus fees details" : "no fees details") : Issue(bus ? "busfees" : "generalfees", items);
        }
        case "ConfirmFees": {
            var ids = List("feeCollectionIds");
            return Confirm(_ => Take(key == "DOWNLOAD_BUSFEES" ? "busfees" : "generalfees", i => ids.Contains(S(i, "FeeCollectionId"))),
                "no fees details to confirm", "{0} payments confirmed");
        }
        case "DownloadAttendance": {
            var items = Pending("attendance", InRange);
            return items.Count == 0 ? Text(404, "No attendance details to download") : Issue("attendance", items);
        }
        case "ConfirmAttendance":
            return Confirm(_ => Take("attendance", InRange), "no student attendance details", "{0} attendance days confirmed");
        case "DownloadStudentData": {
            var items = Pending("students");
            return items.Count == 0 ? Text(404, "no student details for updation") : Issue("students", items);
        }
        case "ConfirmDownloadStudentData": {
            var ids = List("studentIds");
            if (key != "DOWNLOAD_STUDENT_PHOTO")
                return Confirm(_ => Take("students", i => ids.Contains(S(i, "OfflineStudentId"))), "no student details to synchronize", "Synchronized {0} students");
            return Confirm(_ => {
                var hit = Directory.GetFiles(Path.GetDirectoryName(At("pending", "photos", "x"))!).Where(f => ids.Contains(inst + Path.GetFileName(f))).ToList();
                foreach (var f in hit) File.Move(f, At("confirmed", "photos", Path.GetFileName(f)), true);
                return hit.Count;
            }, "no student photos to synchronize", "Synchronized {0} photos");
        }
        case "DownloadDirectory": {
            var files = Directory.GetFiles(Path.GetDirectoryName(At("pending", "photos", "x"))!);
            if (files.Length == 0) return Text(404, "no photos to download");
            return Results.Json(new { files = files.ToDictionary(f => Path.GetFileName(f), f => Convert.ToBase64String(File.ReadAllBytes(f))) });
        }
        case "DownloadMarks": {
            var ids = List("markUploadedId");
            return Issue("marks", Pending("marks", i => ids.Contains(S(i, "OfflineUploadedId"))));
        }
        case "ConfirmMarkEntry": {
            if (S(b, "batchId") != "") return ConfirmBatch("MarkEntry");
            var ids = List("offlineUploadedIds");
            return Confirm(_ => Take("marks", i => ids.Contains(S(i, "OfflineUploadedId"))), "No Data", "Synchronized {0} mark uploads");
        }
        case "confirmActivityDetailsUpload":
            return ConfirmBatch("ActivityDetails");
        case "DeleteMarkEntry": {
            var ids = List("markUploadedId");
            var removed = new List<string>();
            foreach (var p in Directory.GetFiles(Path.GetDirectoryName(At("batches", "x"))!, "*.ids")) {
                var held = File.ReadAllText(p).Split(',', StringSplitOptions.RemoveEmptyEntries);
                removed.AddRange(held.Intersect(ids));
                File.WriteAllText(p, string.Join(",", held.Except(ids)));
            }
            return removed.Count == 0 ? Text(404, "No Data") : Results.Json(new { uploadedId = string.Join(",", removed) });
        }
        case "DownloadRemarks": {
            var items = Pending("remarks");
            return items.Count == 0 ? Text(404, "no remarks to download") : Issue("remarks", items);
        }
        case "ConfirmFeedback":
            return Confirm(t => {
                if (!File.Exists(t)) return 0;
                var sent = Read(t).Select(i => i!.ToJsonString()).ToHashSet();
                return Take("remarks", i => sent.Contains(i.ToJsonString()));
            }, "no remarks to confirm", "{0} remarks confirmed");
        default:
            return Text(404, "Unknown operation " + op);
    }
}
