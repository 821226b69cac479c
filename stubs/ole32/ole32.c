/* Stand-in for Windows' ole32.dll, which this machine does not have. Mono creates a COM class
   through CoCreateInstance; this one hands out a minimal COM object (IUnknown alone, with a
   reference count), so that the Excel stand-in's Application is a COM object to Mono and
   Marshal.ReleaseComObject accepts it. Built by gcc into libole32.so. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define S_OK 0
#define E_NOINTERFACE ((int32_t)0x80004002)
#define E_OUTOFMEMORY ((int32_t)0x8007000E)

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;
static const GUID IID_IUnknown = { 0, 0, 0, { 0xC0, 0, 0, 0, 0, 0, 0, 0x46 } };

typedef struct Unknown Unknown;
typedef struct {
    int32_t (*QueryInterface)(Unknown *self, const GUID *riid, void **ppv);
    uint32_t (*AddRef)(Unknown *self);
    uint32_t (*Release)(Unknown *self);
} UnknownVtbl;
struct Unknown { const UnknownVtbl *vtbl; uint32_t refs; };

static uint32_t add_ref(Unknown *self) { return ++self->refs; }

static uint32_t release(Unknown *self) {
    uint32_t refs = --self->refs;
    if (refs == 0) free(self);
    return refs;
}

static int32_t query_interface(Unknown *self, const GUID *riid, void **ppv) {
    if (memcmp(riid, &IID_IUnknown, sizeof(GUID)) != 0) { *ppv = NULL; return E_NOINTERFACE; }
    add_ref(self);
    *ppv = self;
    return S_OK;
}

static const UnknownVtbl vtbl = { query_interface, add_ref, release };

int32_t CoCreateInstance(const GUID *rclsid, void *outer, uint32_t context, const GUID *riid, void **ppv) {
    (void)rclsid; (void)outer; (void)context;
    Unknown *object = malloc(sizeof(Unknown));
    if (object == NULL) { *ppv = NULL; return E_OUTOFMEMORY; }
    object->vtbl = &vtbl;
    object->refs = 1;
    int32_t hr = query_interface(object, riid, ppv);
    release(object);
    return hr;
}
