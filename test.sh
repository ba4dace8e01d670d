#!/bin/bash
# Builds every project into bin/, starts the licensing-service stand-in on the port that the
# service URL setting names (8080), and runs the tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build SolmeMex.slnx -nologo -v quiet
mono bin/LicensingService.exe 8080 > bin/LicensingService.log 2>&1 &
service=$!
trap 'kill $service' EXIT
for i in $(seq 50); do (echo > /dev/tcp/localhost/8080) 2> /dev/null && break; sleep 0.2; done
timeout 1200 xvfb-run -a mono bin/xunit.console.exe bin/SolmeMex.Tests.dll -noappdomain -parallel none
