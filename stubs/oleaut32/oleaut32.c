/* Stand-in for the Windows running object table of oleaut32.dll, for Mono on Linux (no COM).
   Built as liboleaut32.so beside the program that calls it: RegisterActiveObject keeps an
   object under its CLSID, GetActiveObject hands it back, RevokeActiveObject takes it out. */
#include <string.h>

typedef struct { unsigned char b[16]; } CLSID;
typedef struct IUnknown { struct IUnknownVtbl *lpVtbl; } IUnknown;
typedef struct IUnknownVtbl {
    int (*QueryInterface)(IUnknown *, const void *, void **);
    unsigned int (*AddRef)(IUnknown *);
    unsigned int (*Release)(IUnknown *);
} IUnknownVtbl;

#define S_OK 0
#define E_INVALIDARG ((int)0x80070057)
#define E_OUTOFMEMORY ((int)0x8007000E)
#define MK_E_UNAVAILABLE ((int)0x800401E3)
#define MAX_ENTRIES 64

static struct { CLSID clsid; IUnknown *punk; int cookie; } table[MAX_ENTRIES];
static int next_cookie = 1;

int RegisterActiveObject(IUnknown *punk, const CLSID *rclsid, unsigned int flags, int *pdwRegister)
{
    (void)flags;
    if (!punk || !rclsid || !pdwRegister) return E_INVALIDARG;
    for (int i = 0; i < MAX_ENTRIES; i++) {
        if (!table[i].punk) {
            punk->lpVtbl->AddRef(punk);
            table[i].clsid = *rclsid;
            table[i].punk = punk;
            table[i].cookie = next_cookie++;
            *pdwRegister = table[i].cookie;
            return S_OK;
        }
    }
    return E_OUTOFMEMORY;
}

int GetActiveObject(const CLSID *rclsid, void *reserved, IUnknown **ppunk)
{
    (void)reserved;
    if (!rclsid || !ppunk) return E_INVALIDARG;
    *ppunk = 0;
    /* The newest registration under a CLSID wins, as a new client replaces an older one. */
    int found = -1;
    for (int i = 0; i < MAX_ENTRIES; i++)
        if (table[i].punk && memcmp(&table[i].clsid, rclsid, sizeof(CLSID)) == 0
            && (found < 0 || table[i].cookie > table[found].cookie))
            found = i;
    if (found >= 0) {
        table[found].punk->lpVtbl->AddRef(table[found].punk);
        *ppunk = table[found].punk;
        return S_OK;
    }
    return MK_E_UNAVAILABLE;
}

int RevokeActiveObject(int dwRegister, void *reserved)
{
    (void)reserved;
    for (int i = 0; i < MAX_ENTRIES; i++) {
        if (table[i].punk && table[i].cookie == dwRegister) {
            table[i].punk->lpVtbl->Release(table[i].punk);
            table[i].punk = 0;
            return S_OK;
        }
    }
    return E_INVALIDARG;
}
