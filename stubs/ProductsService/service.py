#!/usr/bin/env python3
"""Stand-in for the products web service, the licence server that the updater service asks
(GetProductos over SOAP) which product versions a licence holds. It always refuses: every
GetProductos call, for any licence, is answered with no products.

Usage: python3 service.py [PORT]  (listens on 127.0.0.1, port 8081 by default)"""
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer

NO_PRODUCTS = (
    '<?xml version="1.0" encoding="utf-8"?>'
    '<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/"><soap:Body>'
    '<GetProductosResponse xmlns="http://tempuri.org/"><GetProductosResult /></GetProductosResponse>'
    '</soap:Body></soap:Envelope>').encode()


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if not self.headers.get("SOAPAction", "").strip('"').endswith("/GetProductos"):
            self.send_error(404)
            return
        self.send_response(200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(NO_PRODUCTS)))
        self.end_headers()
        self.wfile.write(NO_PRODUCTS)


HTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8081), Handler).serve_forever()
