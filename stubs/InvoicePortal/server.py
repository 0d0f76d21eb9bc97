#!/usr/bin/env python3
# Stand-in for the invoice portal web API that 008 InvoicePortalSync*.vb calls (POST api/..., a
# multipart form with one JSON part, Bearer token of the sign-in stand-in stubs/Adal) and for the
# e-invoicing service that StartScreenViewModel.GetInvoiceSharingInvoices asks for the next UBL
# invoice (GET .../purchase/UBL?api_key=..., Basic auth). It keeps its state in memory: invoices
# sent for approval with their approval rows and statuses; each customer's uploaded files waiting
# for download and their received flag; go2UBL files waiting per account with their processed
# flag; the e-invoicing queue per api key. The tests seed it and play the approver through
# POST /admin/... and read it back through GET /admin/state.
#
# Usage: python3 server.py [port]   (port 0 or none: any free port)
# As stubs/LicenseServer: a self-signed certificate for 127.0.0.1 made with openssl at start,
# 127.0.0.1 only, one line "<port> <SHA-1 thumbprint>" printed, then serves until killed. The
# program is pointed at it through ZALRADEX_PORTAL_URI and ZALRADEX_INVOICESHARING_URI=127.0.0.1:<port>.
import base64
import datetime
import email.parser
import email.policy
import json
import os
import sys
import threading
import uuid
from http.server import BaseHTTPRequestHandler
from urllib.parse import parse_qs, urlparse

sys.path.insert(0, os.path.join(os.path.dirname(os.path.abspath(__file__)), "..", "LicenseServer"))
from server import serve  # noqa: E402  (the licence stand-in's TLS start)

lock = threading.Lock()
invoices = {}      # InvoiceGUID -> invoice sent for approval, with its "Approvals"
uploaded = []      # customers' files: AzureAccountID, InvoiceType, InvoiceGUID, OriginalName, ...
go2ubl = []        # go2UBL files: AzureAccountID, InvoiceGUID, FileType, OriginalName, Processed, ...
einvoicing = {}    # api key -> {"User", "Password", "Queue": [UBL documents]}
next_id = [0]


def now():
    return datetime.datetime.utcnow().strftime("%Y-%m-%dT%H:%M:%S.%f")[:23]


def parse_time(text):
    # .NET writes up to seven decimals; the seconds are enough here.
    return datetime.datetime.strptime((text or "0001-01-01T00:00:00")[:19], "%Y-%m-%dT%H:%M:%S")


def result(success, message=None, **fields):
    return dict(Success=success, ErrorMessage=message, **fields)


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_GET(self):
        url = urlparse(self.path)
        if url.path == "/admin/state":
            with lock:
                return self.send_json(200, {"Invoices": invoices, "Uploaded": uploaded, "Go2UBL": go2ubl,
                                            "EInvoicing": einvoicing})
        if url.path != "/api/sharing/auto/invoice/get/new/next/purchase/UBL":
            return self.send_json(404, result(False, "Niet gevonden."))
        account = einvoicing.get(parse_qs(url.query).get("api_key", [""])[0])
        user_password = self.credentials("Basic")
        if account is None or user_password != "%s:%s" % (account["User"], account["Password"]):
            return self.send_json(401, result(False, "Unauthorized"))
        with lock:
            document = account["Queue"].pop(0).encode("utf-8") if account["Queue"] else b""
        self.send(200, "application/xml; charset=utf-8", document)

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        path = urlparse(self.path).path
        if path.startswith("/admin/"):
            with lock:
                return self.send_json(200, self.admin(path[len("/admin/"):], json.loads(body)))
        account = self.credentials("Bearer").split("|")[0]
        if not account:
            return self.send_json(401, result(False, "Authorization has been denied for this request."))
        parts = email.parser.BytesParser(policy=email.policy.HTTP).parsebytes(
            b"Content-Type: " + self.headers.get("Content-Type", "").encode() + b"\r\n\r\n" + body)
        files, request = [], None
        for part in parts.iter_parts() if parts.is_multipart() else []:
            if part.get_content_type() == "text/plain":
                request = json.loads(part.get_content())
            else:
                files.append(part)
        if not isinstance(request, dict):
            return self.send_json(400, result(False, "Geen gegevens ontvangen."))
        handler = ROUTES.get(path.lower())
        if handler is None:
            return self.send_json(404, result(False, "Niet gevonden."))
        with lock:
            answer = handler(account, request, files)
        if isinstance(answer, tuple):
            self.send(200, *answer)
        else:
            self.send_json(200 if answer["Success"] else 404, answer)

    def admin(self, action, data):
        guid = data.get("InvoiceGUID") or str(uuid.uuid4())
        if action == "uploaded":
            uploaded.append(dict(data, InvoiceGUID=guid, Received=False, AddedDate=now()))
        elif action == "go2ubl":
            go2ubl.append(dict(data, InvoiceGUID=guid, Processed=False, AddedDate=now()))
        elif action == "einvoicing":
            queue = einvoicing.setdefault(data["api_key"], {"User": data["User"], "Password": data["Password"], "Queue": []})
            queue["Queue"].append(data["Document"])
        elif action == "approval":
            # The approver's decision on the portal: status, comment.
            for invoice in invoices.values():
                for approval in invoice["Approvals"]:
                    if approval["ApprovalGUID"] == data["ApprovalGUID"]:
                        approval.update(data, LastUpdated=now())
        return {"InvoiceGUID": guid}

    def credentials(self, scheme):
        header = self.headers.get("Authorization", "")
        if not header.startswith(scheme + " "):
            return ""
        try:
            return base64.b64decode(header[len(scheme) + 1:]).decode("utf-8")
        except ValueError:
            return ""

    def send_json(self, status, data):
        self.send(status, "application/json; charset=utf-8", json.dumps(data).encode("utf-8"))

    def send(self, status, content_type, data):
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, format, *args):
        pass


def multipart(files, describe):
    # Each file part is followed by its JSON part, as the download callers read them. With nothing
    # waiting, a failed result without a message: the callers read a multipart only on success and
    # take that answer as "no new invoices" (a customer's: on to the next customer).
    if not files:
        return result(False)
    boundary = uuid.uuid4().hex
    body = b""
    for item in files:
        body += ("--%s\r\nContent-Type: %s\r\nContent-Disposition: attachment; filename=\"%s\"\r\n\r\n"
                 % (boundary, item["ContentType"], item["OriginalName"])).encode() + base64.b64decode(item["Data"]) + b"\r\n"
        body += ("--%s\r\nContent-Type: application/json; charset=utf-8\r\n\r\n%s\r\n"
                 % (boundary, json.dumps(describe(item)))).encode()
    return "multipart/form-data; boundary=%s" % boundary, body + ("--%s--\r\n" % boundary).encode()


def upload_for_approval(account, request, files):
    if not request.get("ExternalInvoiceID") or not request.get("KingAdministratieCode"):
        return result(False, "Factuurnummer of administratie ontbreekt")
    if not request.get("Approvercollection"):
        return result(False, "Geen fiatteurs ontvangen")
    guid = str(uuid.uuid4())
    invoice = dict(request, InvoiceGUID=guid, UploadedBy=account, InvoiceStatus=0, Approvals=[],
                   Files=[part.get_filename() for part in files])
    for approver in request["Approvercollection"]:
        invoice["Approvals"].append(new_approval(guid, approver))
    invoices[guid] = invoice
    return result(True, InvoiceGUID=guid, ApproverGUIDCollection=guids(invoice["Approvals"]))


def new_approval(invoice_guid, approver):
    next_id[0] += 1
    return dict(approver, DbID=next_id[0], InvoiceGUID=invoice_guid, ApprovalGUID=str(uuid.uuid4()),
                ApprovalStatus=int(approver.get("ApprovalStatus") or 0), AddedDate=now(), LastUpdated=now())


def guids(approvals):
    return [{"ApproverAzureAccountID": a["AzureAccountName"], "InvoiceGUID": a["InvoiceGUID"], "ApprovalGUID": a["ApprovalGUID"],
             "LastUpdated": a["LastUpdated"], "SELVINIAApproveInvoiceID": a.get("SELVINIAApproveInvoiceID") or 0} for a in approvals]


def approval_status(account, request, files):
    since = parse_time(request.get("LastInvoicePortalSyncTime"))
    rows = []
    for invoice in invoices.values():
        if invoice["UploadedBy"] == account and invoice["KingAdministratieCode"] == request.get("KingAdministratieCode"):
            for a in invoice["Approvals"]:
                if parse_time(a["LastUpdated"]) >= since:
                    rows.append({"InvoiceGUID": a["InvoiceGUID"], "ApprovalGUID": a["ApprovalGUID"], "AzureAccountName": a["AzureAccountName"],
                                 "ApprovalStatus": a["ApprovalStatus"], "Comments": a.get("Comments"), "LastUpdated": a["LastUpdated"],
                                 "AddedDate": a["AddedDate"], "ApproveBeforeDate": a.get("ApproveBeforeDate") or "0001-01-01",
                                 "ForwardToAzureAccountName": a.get("ForwardToApproverName"),
                                 "createdByApproverAccountName": a.get("ForwardedByApproverName"),
                                 "CreatedByApproverComment": a.get("CreatedByApproverComment"),
                                 "ApproverCommentForNextApprover": a.get("ApproverCommentForNextApprover"),
                                 "Archived": bool(a.get("Archived")), "ApproveOrder": a.get("ApproveOrder"),
                                 "MinimumApprovers": int(a.get("MinimumApprovers") or 0), "ApproverGroup": int(a.get("ApproveGroup") or 0),
                                 "ApproverGroupOrder": int(a.get("ApproveGroupOrder") or 0), "LockForwarding": a.get("LockForwarding"),
                                 "DbID": a["DbID"]})
    return result(True, InvoiceStatusCollection=rows)


def set_approval_status(account, request, files):
    for a in invoices.get(request.get("InvoiceGUID"), {"Approvals": []})["Approvals"]:
        if a["ApprovalGUID"] == request.get("ApprovalGUID"):
            a.update(ApprovalStatus=request["ApprovalStatus"], LastUpdated=now(), Archived=a.get("Archived") or request["ApprovalStatus"] == 99)
            return result(True, InvoiceGUID=a["InvoiceGUID"])
    return result(False, "Fiattering niet gevonden")


def update_invoice_status(account, request, files):
    invoice = invoices.get(request.get("InvoiceGUID"))
    if invoice is None:
        return result(False, "Factuur niet gevonden")
    invoice["InvoiceStatus"] = request["ApprovalStatus"]
    return result(True, InvoiceGUID=invoice["InvoiceGUID"])


def update_approval_list(account, request, files):
    invoice = invoices.get(request.get("InvoiceGUID"))
    if invoice is None:
        return result(False, "Factuur niet gevonden")
    known = {a["ApprovalGUID"]: a for a in invoice["Approvals"]}
    listed = []
    for approver in request.get("ApprovalList") or []:
        if approver.get("ApprovalGUID") in known:
            a = known[approver["ApprovalGUID"]]
            a.update(approver, ApprovalStatus=int(approver.get("ApprovalStatus") or 0), LastUpdated=now())
        else:
            a = new_approval(invoice["InvoiceGUID"], approver)
            invoice["Approvals"].append(a)
        listed.append(a)
    for a in invoice["Approvals"]:
        if a not in listed:
            a.update(Archived=True, LastUpdated=now())
    return result(True, InvoiceGUID=invoice["InvoiceGUID"], ApproverGUIDCollection=guids(listed))


def waiting_uploads(request):
    return [f for f in uploaded if f["AzureAccountID"] == request.get("AzureAccountID") and not f["Received"]]


def count_uploaded(account, request, files):
    return result(True, DocumentCount=len(waiting_uploads(request)))


def download_uploaded(account, request, files):
    return multipart([f for f in waiting_uploads(request) if f["InvoiceType"] == request.get("InvoiceType")],
                     lambda f: {"AzureAccountName": f["AzureAccountID"], "AzureAccountID": f["AzureAccountID"], "InvoiceGUID": f["InvoiceGUID"],
                                "OriginalName": f["OriginalName"], "AddedDate": f["AddedDate"], "LastUpdated": f["AddedDate"], "InvoiceStatus": "0"})


def received_uploaded(account, request, files):
    found = [f for f in uploaded if f["InvoiceGUID"] == request.get("InvoiceGUID")]
    for f in found:
        f.update(Received=True, ReceivedBy=request.get("AzureAccountName"))
    return result(bool(found), None if found else "Bestand niet gevonden")


def waiting_go2ubl(request):
    return [f for f in go2ubl if f["AzureAccountID"] == request.get("AzureAccountID") and not f["Processed"]]


def count_go2ubl(account, request, files):
    return result(True, DocumentCount=len({f["InvoiceGUID"] for f in waiting_go2ubl(request)}))


def download_go2ubl(account, request, files):
    return multipart(waiting_go2ubl(request),
                     lambda f: {"AzureAccountName": f["AzureAccountID"], "InvoiceGUID": f["InvoiceGUID"], "OriginalName": f["OriginalName"],
                                "PostedBy": "GO2UBL", "FileType": f["FileType"], "AddedDate": f["AddedDate"], "LastUpdated": f["AddedDate"],
                                "Processed": False})


def processed_go2ubl(account, request, files):
    found = [f for f in go2ubl if f["InvoiceGUID"] == request.get("InvoiceGUID") and f["FileType"] == request.get("FileType")]
    for f in found:
        f["Processed"] = bool(request.get("Processed"))
    return result(bool(found), None if found else "Bestand niet gevonden")


ROUTES = {
    "/api/invoices/invoicesuploadedfromselvinia": upload_for_approval,
    "/api/invoices/approvalstatus": approval_status,
    "/api/invoices/setapprovalstatus": set_approval_status,
    "/api/invoices/updateapprovalstatus": update_invoice_status,
    "/api/invoices/updateapprovallist": update_approval_list,
    "/api/invoicesuploaded/countinvoicesuploaded": count_uploaded,
    "/api/invoicesuploaded/downloadinvoicesuploaded": download_uploaded,
    "/api/invoicesuploaded/updateinvoicesuploadedreceivedstatus": received_uploaded,
    "/api/invoicesublwebservices/countgo2ublinvoices": count_go2ubl,
    "/api/invoicesublwebservices/downloadublinvoices": download_go2ubl,
    "/api/invoicesublwebservices/updateublinvoicereceivedstatus": processed_go2ubl,
}


if __name__ == "__main__":
    serve(Handler)
