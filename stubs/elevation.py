# Stand-in for the elevation web API (https://maps.googleapis.com/maps/api/elevation/xml), which
# can't be had here. It answers GET /maps/api/elevation/xml?locations=LAT,LNG&key=KEY in the API's
# XML form, on 127.0.0.1:443, with status
#   REQUEST_DENIED (and no result) when the key is empty,
#   INVALID_REQUEST (and no result) when locations is not two numbers,
#   else OK, with elevation = 1000 + 10 * LAT + 5 * LNG (metres).
# Usage: python3 elevation.py CERTIFICATE KEY
import http.server, ssl, sys, urllib.parse


class Elevation(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        url = urllib.parse.urlsplit(self.path)
        if url.path != "/maps/api/elevation/xml":
            return self.send_error(404)
        query = urllib.parse.parse_qs(url.query)
        try:
            lat, lng = (float(part) for part in query.get("locations", [""])[0].split(","))
            status = "OK"
        except ValueError:
            status = "INVALID_REQUEST"
        if not query.get("key"):
            status = "REQUEST_DENIED"
        body = "<status>%s</status>" % status
        if status == "OK":
            body += ("<result><location><lat>%s</lat><lng>%s</lng></location>"
                     "<elevation>%.2f</elevation></result>" % (lat, lng, 1000 + 10 * lat + 5 * lng))
        body = ('<?xml version="1.0" encoding="UTF-8"?>\n'
                "<ElevationResponse>%s</ElevationResponse>\n" % body).encode()
        self.send_response(200)
        self.send_header("Content-Type", "application/xml; charset=UTF-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


server = http.server.ThreadingHTTPServer(("127.0.0.1", 443), Elevation)
context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.load_cert_chain(sys.argv[1], sys.argv[2])
server.socket = context.wrap_socket(server.socket, server_side=True)
server.serve_forever()
