#!/bin/bash
# Empties the MailMgr test mailboxes (all accounts in account.env) and postfix's queue.
# Same as `start.sh --clear`. UIDs keep counting up, so a UIDL is never reused.
exec bash "$(dirname "${BASH_SOURCE[0]}")/start.sh" --clear
