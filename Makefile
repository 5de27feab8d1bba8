# make test: builds WelnoRix and runs its tests; make run: builds and starts WelnoRix.
XVFB := $(if $(DISPLAY),,xvfb-run -a)
OUT := src/bin/Debug/net48

STUBS := stubs/talrator.exe stubs/libkernel32.so
PRELOAD := LD_PRELOAD=$(CURDIR)/stubs/libkernel32.so

test: $(STUBS)
	$(XVFB) env $(PRELOAD) dotnet test tests

run: $(STUBS)
	dotnet build src
	cp stubs/talrator.exe stubs/echipament.txt $(OUT)/
	cd $(OUT) && MONO_IOMAP=all $(XVFB) env $(PRELOAD) mono WelnoRix.exe

stubs/talrator.exe: stubs/talrator.c
	gcc -O2 -Wall -o $@ $<

stubs/libkernel32.so: stubs/kernel32.c
	gcc -O2 -Wall -shared -fPIC -o $@ $<

.PHONY: test run
