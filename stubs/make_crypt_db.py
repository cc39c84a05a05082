#!/usr/bin/env python3
"""Stand-in tool: makes a crypt database (companyDetails: cif, cert_blob) for one NIF.

Generates a self-signed certificate and key with openssl, packs them as legacy PKCS#12 with an
empty password (the form Mono reads), protects the PFX in the DPAPI stand-in's form (see
dpapi.c) and stores it for the NIF.  Usage: make_crypt_db.py NIF crypt.sqlite
"""
import os, sqlite3, subprocess, sys, tempfile

SCHEMA = os.path.join(os.path.dirname(os.path.abspath(__file__)), "..", "001_part", "src", "crypt_schema.sql")


def main(nif, db_path):
    with tempfile.TemporaryDirectory() as tmp:
        key, crt, pfx = (os.path.join(tmp, n) for n in ("k.pem", "c.pem", "c.pfx"))
        subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "365",
                        "-subj", "/CN=" + nif + "/serialNumber=" + nif, "-keyout", key, "-out", crt],
                       check=True, capture_output=True)
        subprocess.run(["openssl", "pkcs12", "-export", "-inkey", key, "-in", crt, "-out", pfx,
                        "-passout", "pass:", "-certpbe", "PBE-SHA1-3DES", "-keypbe", "PBE-SHA1-3DES",
                        "-macalg", "sha1"], check=True, capture_output=True)
        with open(pfx, "rb") as f:
            blob = b"DPAPI-STUB" + bytes(b ^ 0x5A for b in f.read())
    con = sqlite3.connect(db_path)
    with open(SCHEMA) as f:
        con.executescript(f.read().replace("CREATE TABLE", "CREATE TABLE IF NOT EXISTS"))
    con.execute("INSERT OR REPLACE INTO companyDetails (cif, cert_blob) VALUES (?, ?)", (nif, blob))
    con.commit()
    con.close()
    print("crypt database " + db_path + " holds a certificate for " + nif)


if __name__ == "__main__":
    if len(sys.argv) != 3:
        sys.exit("usage: make_crypt_db.py NIF crypt.sqlite")
    main(sys.argv[1], sys.argv[2])
