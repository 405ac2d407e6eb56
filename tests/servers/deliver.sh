#!/bin/bash
# Puts one raw message (stdin, or FILE) into a MailMgr test mailbox exactly as given, without
# SMTP (no Received/Return-Path headers added). Usage: deliver.sh [USER] [FILE] < message
# USER defaults to the main account (account.env). Dovecot sends bare LF lines as CRLF over POP3.
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
. "$here/account.env"
user="${1:-$MAIL_USER}"
dir="$MAIL_ROOT/$user/Maildir"
[ -d "$dir/new" ] || { echo "no mailbox $dir (run start.sh first)" >&2; exit 1; }
name="$(date +%s).M$(date +%N)P$$R$RANDOM.mailmgr-test"
cat "${2:-/dev/stdin}" >"$dir/tmp/$name"
chown "$MAIL_OWNER:$MAIL_OWNER" "$dir/tmp/$name"
chmod 0600 "$dir/tmp/$name"
mv "$dir/tmp/$name" "$dir/new/$name"
