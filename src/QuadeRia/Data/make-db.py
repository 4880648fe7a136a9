"""Makes an Access file (a SQLite 3 file here, see stubs/Access) from SQL scripts: make-db.py file script.sql..."""
import os
import sqlite3
import sys

target, scripts = sys.argv[1], sys.argv[2:]
os.makedirs(os.path.dirname(target), exist_ok=True)
if os.path.exists(target):
    os.remove(target)
with sqlite3.connect(target) as connection:
    for script in scripts:
        connection.executescript(open(script, encoding="utf-8").read())
connection.close()
