#!/usr/bin/env bash
# Installs what the library and its tests need on Debian when missing (Mono, Xvfb, MariaDB, CUPS with
# a PDF queue, and the local servers and tools the tests use),
# starts MariaDB on 127.0.0.1:3306 and loads src/schema.sql into a fresh database "ralmero"
# (user ralmero/ralmero), and starts CUPS with the default queue "PDF" (cups-pdf).
set -euo pipefail
cd "$(dirname "$0")/.."
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v mariadbd >/dev/null || need+=(mariadb-server)
command -v cupsd >/dev/null || need+=(cups cups-pdf)
# Used by the tests: a serial pty pair, openssl, a local FTP server, mdbtools, pdftotext.
command -v socat >/dev/null || need+=(socat)
command -v openssl >/dev/null || need+=(openssl)
command -v mdb-tables >/dev/null || need+=(mdbtools)
command -v pdftotext >/dev/null || need+=(poppler-utils)
/usr/bin/python3 -c "import pyftpdlib" 2>/dev/null || need+=(python3-pyftpdlib)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
# The library names its tables in mixed case, as on a Windows server: names are kept in lower case.
printf '[mysqld]\nlower_case_table_names=1\nbind-address=127.0.0.1\nport=3306\n' > /etc/mysql/mariadb.conf.d/99-ralmero.cnf
if mariadb-admin ping >/dev/null 2>&1 && [ "$(mariadb -N -e 'select @@lower_case_table_names')" != 1 ]; then
  mariadb-admin shutdown
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mariadbd-safe >/dev/null 2>&1 &)
  for _ in $(seq 1 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "drop database if exists ralmero; create database ralmero character set utf8mb4;
  create user if not exists 'ralmero'@'127.0.0.1' identified by 'ralmero';
  create user if not exists 'ralmero'@'localhost' identified by 'ralmero';
  grant all on ralmero.* to 'ralmero'@'127.0.0.1'; grant all on ralmero.* to 'ralmero'@'localhost';"
mariadb ralmero < src/schema.sql
pgrep -x cupsd >/dev/null || cupsd
for _ in $(seq 1 30); do LC_ALL=C lpstat -r | grep -qx "scheduler is running" && break; sleep 1; done
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
fi
lpadmin -d PDF
