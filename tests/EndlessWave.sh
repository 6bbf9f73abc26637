#!/bin/sh
# Test helper: makes the named pipe $1 and, in the background, feeds it an 8000 Hz 16-bit mono
# wave header with one second of silence in a single write (sox reads the header from the pipe's
# first block), then 0.1 s of silence every 0.1 s for at most a minute: a source whose
# conversion lasts until it is aborted.
mkfifo "$1" || exit 1
{
  { printf 'RIFF\377\377\377\177WAVEfmt \020\000\000\000\001\000\001\000\100\037\000\000\200\076\000\000\002\000\020\000data\377\377\377\177'
    head -c 16000 /dev/zero; } | dd bs=16044 count=1 iflag=fullblock 2>/dev/null
  i=0
  while [ $i -lt 600 ] && head -c 1600 /dev/zero; do sleep 0.1; i=$((i + 1)); done
} > "$1" 2>/dev/null &
