#!/usr/bin/env bash
# Stand-in for the SQL Server and the printer that MapaCCL50 is used with: starts a local
# MariaDB server with the login mapa (password mapa) and the accounting database contab, which
# holds the four tables that CL_Dados reads (stubs/contab.sql, schema only), and cupsd with
# Debian's cups-pdf printer as the default printer.
set -e
here=$(cd "$(dirname "$0")" && pwd)
mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
mysql -e "CREATE USER IF NOT EXISTS 'mapa'@'localhost' IDENTIFIED BY 'mapa';
  GRANT ALL ON \`contab%\`.* TO 'mapa'@'localhost';
  CREATE DATABASE IF NOT EXISTS contab"
mysql contab < "$here/contab.sql"
pgrep -x cupsd >/dev/null || cupsd
lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
