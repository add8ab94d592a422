"""Stand-in for the program's outside web sites: the vendor's site (www.vendor.example), the IDE
portal (www.ide-portal.example) and the SDK downloads (downloads.example).

The program reaches them through its proxy setting (Preferences > General: UseProxy, ProxyServer,
ProxyPort), so this answers as that proxy: each request names the whole address of the host it is
for. It serves only what the program's callers ask for:
  www.vendor.example/version.txt, /liteversion.txt   the version line of version.txt in this folder
  www.vendor.example/getuserexpiration.php           always a refusal ("ERR..."): no licence passes
  www.ide-portal.example/monkeydemolocation.txt      the address of the demo archive below
  www.ide-portal.example/DemoWarning.txt             DemoWarning.txt in this folder
  www.ide-portal.example/MonkeyDemo.zip              stubs/monkey zipped into a MonkeyDemo folder
  downloads.example/sdks/NAME.zip                    the folder sdks/NAME of this folder, zipped
  downloads.example/sdks/NAME.exe                    the stand-in installer (installer/), which ends at once
Everything else gets 404. Start: python3 server.py [port]   (port 8080 when not given)
"""
import io
import os
import sys
import zipfile
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit

HERE = os.path.dirname(os.path.abspath(__file__))
MONKEY = os.path.join(HERE, "..", "monkey")
INSTALLER = os.path.join(HERE, "installer", "bin", "Installer.exe")


def zip_folder(folder, top):
    """The files under folder, each under top/ in the archive. A zip holds no links, and under
    MONO_IOMAP two folders named alike but for case unpack into one: a folder with a link to it
    beside it (stubs/monkey's bin and Bin) is archived once, under the link's name (Bin, as the
    program's translator paths name it); the SDK's tools link the other name when they first run."""
    data = io.BytesIO()
    with zipfile.ZipFile(data, "w", zipfile.ZIP_DEFLATED) as archive:
        for root, dirs, files in os.walk(folder, followlinks=True):
            linked = {os.path.realpath(os.path.join(root, d)) for d in dirs if os.path.islink(os.path.join(root, d))}
            dirs[:] = [d for d in dirs if d not in ("obj",) and (os.path.islink(os.path.join(root, d)) or os.path.realpath(os.path.join(root, d)) not in linked)]
            for name in files:
                path = os.path.join(root, name)
                archive.write(path, top + "/" + os.path.relpath(path, folder).replace(os.sep, "/"))
    return data.getvalue()


def read(path):
    with open(path, "rb") as f:
        return f.read()


def answer(host, path):
    """The body served for host and path, or None when nothing is served there."""
    if host == "www.vendor.example":
        if path in ("/version.txt", "/liteversion.txt"):
            return [l for l in read(os.path.join(HERE, "version.txt")).splitlines() if not l.startswith(b"#")][0]
        if path == "/getuserexpiration.php":
            return b"ERR: no such active licence"
    elif host == "www.ide-portal.example":
        if path == "/monkeydemolocation.txt":
            return b"http://www.ide-portal.example/MonkeyDemo.zip"
        if path == "/DemoWarning.txt":
            return read(os.path.join(HERE, "DemoWarning.txt"))
        if path == "/MonkeyDemo.zip":
            return zip_folder(MONKEY, "MonkeyDemo")
    elif host == "downloads.example" and path.startswith("/sdks/"):
        name = path[len("/sdks/"):]
        folder = os.path.join(HERE, "sdks", name[:-len(".zip")])
        if name.endswith(".zip") and "/" not in name and os.path.isdir(folder):
            return zip_folder(folder, name[:-len(".zip")])
        if name.endswith(".exe") and "/" not in name and os.path.isfile(INSTALLER):
            return read(INSTALLER)
    return None


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlsplit(self.path)
        body = answer((url.hostname or self.headers.get("Host", "").split(":")[0]).lower(), url.path)
        if body is None:
            self.send_error(404)
            return
        self.send_response(200)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8080
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
