#!/bin/bash
# Starts the program as its users run it: under Mono, with MONO_IOMAP=all for its Windows paths,
# in a virtual X display when there is none.
cd "$(dirname "$0")/src/bin/Release"
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then exec xvfb-run -a -s "-screen 0 1024x768x24" mono BraviMex.exe; else exec mono BraviMex.exe; fi
