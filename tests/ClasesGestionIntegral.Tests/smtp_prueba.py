"""Tiny SMTP receiver for the tests: listens on 127.0.0.1 on a free port, prints the port,
takes one message (accepting AUTH LOGIN/PLAIN), writes the whole session to the file given as
its argument and exits. It gives up after 60 seconds."""
import socket
import sys

salida = sys.argv[1]
srv = socket.socket()
srv.bind(("127.0.0.1", 0))
srv.listen(1)
srv.settimeout(60)
print(srv.getsockname()[1], flush=True)
con, _ = srv.accept()
con.settimeout(60)
lector = con.makefile("rb")
log = []


def responder(texto):
    con.sendall((texto + "\r\n").encode())


def linea():
    dato = lector.readline().decode("utf-8", "replace").rstrip("\r\n")
    log.append(dato)
    return dato


responder("220 prueba ESMTP")
while True:
    orden = linea()
    verbo = orden.upper()
    if verbo.startswith("EHLO"):
        responder("250-prueba\r\n250 AUTH LOGIN PLAIN")
    elif verbo.startswith("AUTH LOGIN"):
        responder("334 VXNlcm5hbWU6")
        linea()
        responder("334 UGFzc3dvcmQ6")
        linea()
        responder("235 ok")
    elif verbo.startswith("AUTH PLAIN"):
        if len(orden.split()) < 3:
            responder("334 ")
            linea()
        responder("235 ok")
    elif verbo.startswith("DATA"):
        responder("354 fin con .")
        while linea() != ".":
            pass
        responder("250 recibido")
    elif verbo.startswith("QUIT") or orden == "":
        responder("221 chau")
        break
    else:
        responder("250 ok")
con.close()
with open(salida, "w", encoding="utf-8") as f:
    f.write("\n".join(log))
