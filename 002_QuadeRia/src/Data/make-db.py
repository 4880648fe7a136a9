"""Makes an Access file (a SQLite 3 file here, see stubs/Access) from a SQL script: make-db.py script.sql file."""
import os
import sqlite3
import sys

script, target = sys.argv[1], sys.argv[2]
os.makedirs(os.path.dirname(target), exist_ok=True)
if os.path.exists(target):
    os.remove(target)
with sqlite3.connect(target) as connection:
    connection.executescript(open(script, encoding="utf-8").read())
connection.close()
