# make: builds the program, its stand-ins and the tests.  make test: also runs the tests (needs an
# X display).  After a build, make run starts the program and make device ARGS="records.txt
# --sensor 80" plugs a logger stand-in in beside it (see README.md).
OUT  = src/bin/Debug/net48
LIBS = stubs/bin/libkernel32.so stubs/bin/libsetupapi.so stubs/bin/libadvapi32.so stubs/bin/libptyshim.so
MONO = env MONO_IOMAP=all LD_LIBRARY_PATH=$(CURDIR)/stubs/bin LD_PRELOAD=$(CURDIR)/stubs/bin/libptyshim.so mono

all: $(LIBS)
	dotnet build tests/ZenlenorBL2.Tests.vbproj

stubs/bin/libkernel32.so: stubs/kernel32.c
stubs/bin/libsetupapi.so stubs/bin/libadvapi32.so: stubs/usbdevices.c
stubs/bin/libptyshim.so: stubs/ptyshim.c
$(LIBS):
	mkdir -p stubs/bin && gcc -shared -fPIC -O2 -o $@ $< -ldl

# The tests run in a new folder of their own, holding the program, the runner and the tests.
test: all
	@dir=$$(mktemp -d) && cp -r tests/bin/Debug/net48/. $$dir && cd $$dir && \
	USB_DEVICE_DIR=$$dir/usb timeout 3000 $(MONO) xunit.console.exe ZenlenorBL2.Tests.dll -noappdomain -noshadow -xml result.xml; \
	passed=$$(grep -o 'passed="[0-9]*"' result.xml | head -1 | tr -dc 0-9); \
	failed=$$(grep -o 'failed="[0-9]*"' result.xml | head -1 | tr -dc 0-9); \
	echo "$${passed:-0} passed, $${failed:-1} failed"; [ "$${failed:-1}" = 0 ] && [ "$${passed:-0}" != 0 ]

run:
	cd $(OUT) && $(MONO) ZenlenorBL2.exe

device:
	mono stubs/BL2Device/bin/Debug/net48/BL2Device.exe --dir $(OUT) $(ARGS)

.PHONY: all test run device
