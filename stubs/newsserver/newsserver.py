#!/usr/bin/env python3
"""Stand-in for the suite's channel and news servers (GetChannel.aspx, LoadChannel.aspx), which
cannot be had. Point the code's server names here with http_proxy=http://127.0.0.1:PORT.

    python3 newsserver.py DATA_FOLDER [PORT]     (PORT 0 or none: a free port; the port is printed)

DATA_FOLDER/channels.ini        the channel list that GetChannel.aspx returns
DATA_FOLDER/news/<id>/          one channel's news: HTML files (and NdImages/) with NewsInfo.xml;
                                LoadChannel.aspx answers one line for it when a file there is newer
                                than the last update the client sends (else an empty body), whose last
                                field is the URL of a zip of that folder built on request
                                (/rss/package/<id>.zip)
anything else                   served as a plain file of DATA_FOLDER (e.g. a user channel's feed; a .gb
                                file is a feed sent as charset gb2312)
"""
import base64, io, os, sys, time, zipfile
from email.utils import formatdate
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs, unquote

DATA = os.path.abspath(sys.argv[1])


def decode_info(info):
    """Undoes SecurityHelper.UrlIncrypt: the halves of the base64 text swapped back, UTF-16LE."""
    n = len(info)
    if n > 2:
        info = info[n - n // 2:] + info[:n - n // 2]
    return base64.b64decode(info).decode('utf-16-le')


def last_update(text):
    """The client's last update, local time as DateTime.ToString() writes it here (invariant, en-US or
    zh-CN culture), in whole seconds since the epoch; what does not parse is never."""
    for form in ('%m/%d/%Y %H:%M:%S', '%m/%d/%Y %I:%M:%S %p', '%Y/%m/%d %H:%M:%S'):
        try:
            return time.mktime(time.strptime(text.strip(), form))
        except (ValueError, OverflowError):
            pass
    return float('-inf')


class Handler(BaseHTTPRequestHandler):
    protocol_version = 'HTTP/1.0'

    def do_GET(self):
        url = urlsplit(self.path)
        path = unquote(url.path)
        name = path.rsplit('/', 1)[-1].lower()
        if name == 'getchannel.aspx':
            return self.send_file(os.path.join(DATA, 'channels.ini'), 'text/plain; charset=utf-8')
        if name == 'loadchannel.aspx':
            info = parse_qs(url.query).get('info', [''])[0].replace(' ', '+')
            fields = decode_info(info).split('*')   # 1*serial*hsID*280*channelId*lastModified
            cid = fields[4] if len(fields) > 4 else ''
            folder = os.path.join(DATA, 'news', cid)
            mtimes = [os.path.getmtime(os.path.join(r, f)) for r, _, fs in os.walk(folder) for f in fs] if cid.isdigit() else []
            since = last_update(fields[5] if len(fields) > 5 else '')
            body = ''
            # The client's time has whole seconds: a file counts as newer from the next second on.
            if any(int(m) > since for m in mtimes):
                host = self.headers.get('Host') or url.netloc
                stamp = formatdate(max(mtimes))
                body = '%s`%s`%s`%d`http://%s/rss/package/%s.zip\r\n' % (
                    cid, 'news' + cid, stamp, len(os.listdir(folder)), host, cid)
            return self.send_bytes(body.encode('utf-8'), 'text/plain; charset=utf-8')
        if path.startswith('/rss/package/') and name.endswith('.zip') and name[:-4].isdigit():
            folder = os.path.join(DATA, 'news', name[:-4])
            if not os.path.isdir(folder):
                return self.send_error(404)
            buf = io.BytesIO()
            with zipfile.ZipFile(buf, 'w', zipfile.ZIP_DEFLATED) as z:
                for root, _, files in os.walk(folder):
                    for f in files:
                        full = os.path.join(root, f)
                        z.write(full, os.path.relpath(full, folder))
            return self.send_bytes(buf.getvalue(), 'application/zip')
        full = os.path.normpath(os.path.join(DATA, path.lstrip('/')))
        if not full.startswith(DATA + os.sep):
            return self.send_error(404)
        types = {'.xml': 'text/xml; charset=utf-8', '.gb': 'text/xml; charset=gb2312', '.jpg': 'image/jpeg', '.png': 'image/png'}
        return self.send_file(full, types.get(os.path.splitext(full)[1].lower(), 'text/html; charset=utf-8'))

    def send_file(self, full, ctype):
        if not os.path.isfile(full):
            return self.send_error(404)
        with open(full, 'rb') as f:
            self.send_bytes(f.read(), ctype, formatdate(os.path.getmtime(full), usegmt=True))

    def send_bytes(self, data, ctype, modified=None):
        self.send_response(200)
        self.send_header('Content-Type', ctype)
        self.send_header('Content-Length', str(len(data)))
        if modified:
            self.send_header('Last-Modified', modified)
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, *args):
        pass


server = ThreadingHTTPServer(('127.0.0.1', int(sys.argv[2]) if len(sys.argv) > 2 else 0), Handler)
print(server.server_address[1], flush=True)
server.serve_forever()
