#!/usr/bin/env python3
# Stand-in for the licence service that valnetec/Reference.vb calls (FtpPortal, SOAP 1.1,
# document/literal wrapped, namespace http://tempuri.org/Pos.ec/FtpPortal). It answers HelloWorld
# and always refuses: FtpPortalRegisterServer returns no authorisation code and a refusal message,
# FtpPortalGetHash2 returns no code. It makes no key. Any other request gets a SOAP fault.
# Usage: licence.py WEB_CONFIG; it listens on the address that web.config's setting
# WebFtp_valnetec1_FtpPortal names, until stopped.
import sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit
from xml.sax.saxutils import escape

NS = "http://tempuri.org/Pos.ec/FtpPortal"
SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
url = urlsplit(ET.parse(sys.argv[1]).find(
    ".//setting[@name='WebFtp_valnetec1_FtpPortal']/value").text.strip())


def answer(op, args):
    if op == "HelloWorld":
        return "<HelloWorldResult>Hello World</HelloWorldResult>"
    if op == "FtpPortalRegisterServer":
        refusal = "序號 %s 註冊失敗：本註冊主機不發出授權碼。" % args.get("sn", "")
        return ("<FtpPortalRegisterServerResult><string></string><string>%s</string>"
                "</FtpPortalRegisterServerResult>" % escape(refusal))
    if op == "FtpPortalGetHash2":
        return "<FtpPortalGetHash2Result></FtpPortalGetHash2Result>"
    raise ValueError("unknown operation " + op)


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            if urlsplit(self.path).path != url.path:
                raise ValueError("no service at " + self.path)
            call = ET.fromstring(body).find("{%s}Body" % SOAP)[0]
            ns, op = call.tag[1:].split("}")
            if ns != NS:
                raise ValueError("unknown namespace " + ns)
            args = {c.tag.split("}")[-1]: c.text or "" for c in call}
            status, inner = 200, "<%sResponse xmlns=\"%s\">%s</%sResponse>" % (op, NS, answer(op, args), op)
        except Exception as e:
            status, inner = 500, ("<soap:Fault><faultcode>soap:Client</faultcode>"
                                  "<faultstring>%s</faultstring></soap:Fault>" % escape(str(e)))
        out = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s">'
               "<soap:Body>%s</soap:Body></soap:Envelope>" % (SOAP, inner)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(out)))
        self.end_headers()
        self.wfile.write(out)

    def log_message(self, *args):
        pass


ThreadingHTTPServer((url.hostname, url.port), Handler).serve_forever()
