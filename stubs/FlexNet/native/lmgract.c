/*
 * Stand-in for the FlexNet licensing library (lmgract.dll), which can't be had here.
 * It always refuses: trusted storage is empty, no trial can be added, no licence server
 * answers, so every checkout, activation, repair and borrow fails with its error code.
 * It holds exactly the functions that the licence wrapper (047's FlexNet/FlextNet classes)
 * imports. Built into liblmgract.so by stubs/FlexNet/FlexNet.vbproj.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* ActivationMajorErrors and Feature.ReturnValues as the wrapper reads them. */
enum { ERR_NONE, ERR_SERVICE_UNAVAILABLE, ERR_SERVER_UNREACHABLE, ERR_NO_LICENSE, ERR_NO_TRIAL, ERR_INVALID_DATA };
enum { JOB_SUCCESS, JOB_FAILED, JOB_HANDLE_NULL, JOB_POINTER_NULL };

typedef struct { int majorError, minorError, sysError; } ActivationError;

typedef struct {
    ActivationError error;
    char operationError[512];
    char remoteServer[256];
    int communicationType;
} Activation;

typedef struct { Activation *owner; unsigned int productCount; } LicenseSpec;
typedef struct { int count; } BorrowView;
typedef struct { int isNetwork; char licensePath[256]; char error[512]; } Job;

static int libraryLoaded;

static unsigned int refuse(Activation *act, int major, const char *text)
{
    if (act) {
        act->error.majorError = major;
        act->error.minorError = 0;
        act->error.sysError = 0;
        snprintf(act->operationError, sizeof act->operationError, "%s", text);
    }
    return 0;
}

static void copyText(char *target, size_t size, const char *text)
{
    snprintf(target, size, "%s", text ? text : "");
}

/* Activation handle */

int flxActCommonLibraryInit(const char *runtimePath)
{
    if (libraryLoaded) return 1;
    libraryLoaded = 1;
    return 0;
}

void flxActCommonLibraryCleanup(void) { libraryLoaded = 0; }

unsigned int flxActCommonHandleOpen(void **handle, int mode, ActivationError *error)
{
    Activation *act = calloc(1, sizeof(Activation));
    if (!act) {
        if (error) error->majorError = ERR_SERVICE_UNAVAILABLE;
        return 0;
    }
    *handle = act;
    if (error) memset(error, 0, sizeof *error);
    return 1;
}

unsigned int flxActCommonHandleClose(void *handle)
{
    if (!handle) return 0;
    free(handle);
    return 1;
}

void flxActCommonHandleGetError(void *handle, ActivationError *error)
{
    Activation *act = handle;
    if (!error) return;
    if (act) *error = act->error;
    else { memset(error, 0, sizeof *error); error->majorError = ERR_SERVICE_UNAVAILABLE; }
}

const char *flxActCommonHandleGetLastOpsErrorString(void *handle)
{
    return handle ? ((Activation *)handle)->operationError : NULL;
}

unsigned int flxActCommonHandleSetRemoteServer(void *handle, const char *server)
{
    if (!handle) return 0;
    copyText(((Activation *)handle)->remoteServer, sizeof ((Activation *)handle)->remoteServer, server);
    return 1;
}

const char *flxActCommonHandleGetRemoteServer(void *handle)
{
    return handle ? ((Activation *)handle)->remoteServer : NULL;
}

unsigned int flxActCommonHandleSetCommType(void *handle, int communicationType)
{
    if (!handle) return 0;
    ((Activation *)handle)->communicationType = communicationType;
    return 1;
}

int flxActCommonHandleGetCommType(void *handle)
{
    return handle ? ((Activation *)handle)->communicationType : 0;
}

/* No operation runs long enough here to report progress, so the callback is never called. */
unsigned int flxActCommonHandleSetStatusCallback(void *handle, void *callback, void *callerData)
{
    return handle ? 1 : 0;
}

/* Nothing is sent anywhere, so the proxy is only accepted. */
unsigned int flxActCommonHandleSetProxyDetails(void *handle, unsigned long long port, const char *host, const char *user, const char *password)
{
    return handle ? 1 : 0;
}

unsigned int flxActTransactionCreate(void *handle, unsigned int *transaction, ActivationError *error)
{
    refuse(handle, ERR_SERVER_UNREACHABLE, "No activation server can be reached.");
    if (error) { memset(error, 0, sizeof *error); error->majorError = ERR_SERVER_UNREACHABLE; }
    return 0;
}

unsigned int flxActTransactionDestroy(unsigned int transaction) { return 0; }

unsigned int flxActCommonRepairLocalTrustedStorage(void *handle)
{
    return refuse(handle, ERR_NO_LICENSE, "Trusted storage holds no licence to repair.");
}

/* Trusted storage: always empty */

unsigned int flxActCommonLicSpcCreate(void *handle, void **licenseSpec)
{
    LicenseSpec *spec;
    if (!handle) return 0;
    spec = calloc(1, sizeof(LicenseSpec));
    if (!spec) return refuse(handle, ERR_SERVICE_UNAVAILABLE, "Out of memory.");
    spec->owner = handle;
    *licenseSpec = spec;
    return 1;
}

void flxActCommonLicSpcDelete(void *licenseSpec) { free(licenseSpec); }

unsigned int flxActCommonLicSpcPopulateFromTS(void *licenseSpec)
{
    if (!licenseSpec) return 0;
    ((LicenseSpec *)licenseSpec)->productCount = 0;
    return 1;
}

unsigned int flxActCommonLicSpcPopulateAllFromTS(void *licenseSpec)
{
    return flxActCommonLicSpcPopulateFromTS(licenseSpec);
}

unsigned int flxActCommonLicSpcGetNumberProducts(void *licenseSpec)
{
    return licenseSpec ? ((LicenseSpec *)licenseSpec)->productCount : 0;
}

void *flxActCommonLicSpcGet(void *licenseSpec, int index)
{
    if (licenseSpec) refuse(((LicenseSpec *)licenseSpec)->owner, ERR_NO_LICENSE, "Trusted storage holds no product licence.");
    return NULL;
}

int flxActCommonLicSpcProductDelete(void *licenseSpec, void *product)
{
    if (licenseSpec) refuse(((LicenseSpec *)licenseSpec)->owner, ERR_NO_LICENSE, "Trusted storage holds no such fulfilment record.");
    return 0;
}

static unsigned int refuseTrial(void *licenseSpec)
{
    return refuse(licenseSpec ? ((LicenseSpec *)licenseSpec)->owner : NULL, ERR_NO_TRIAL, "No trial licence can be added to trusted storage.");
}

unsigned int flxActCommonLicSpcAddASRFromBuffer(void *licenseSpec, const char *asr) { return refuseTrial(licenseSpec); }
unsigned int flxActCommonLicSpcAddASRs(void *licenseSpec, const char *asrPath) { return refuseTrial(licenseSpec); }
unsigned int flxActCommonResetTrialASRFromBuffer(void *licenseSpec, const char *asr) { return refuseTrial(licenseSpec); }

/* Product licence records: trusted storage hands none out, so these only see null handles. */

void *flxActCommonProdLicSpcFeatureLineGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcFulfillmentIdGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcTrustFlagsGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcFulfillmentTypeGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcProductIdGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcEntitlementIdGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcSuiteIdGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcExpDateGet(void *product) { return NULL; }
void *flxActCommonProdLicSpcIsDisabled(void *product) { return NULL; }
int flxActCommonProdLicSpcVendorDataGetByKey(void *product, const char *key, const char **value) { if (value) *value = NULL; return 0; }
int flxActCommonProdLicSpcVendorDataGetByIndex(void *product, int index, const char **key, const char **value) { if (key) *key = NULL; if (value) *value = NULL; return 0; }
int flxActCommonProdLicSpcVendorDataGetCount(void *product, int *count) { if (count) *count = 0; return 0; }

/* Borrowing (non-zero means failure here) */

int flxActBorrowActivate(const char *entitlementId, const char *productId, const char *expiration, const char *server, const char *fulfillmentId, int length, ActivationError *error)
{
    if (error) { memset(error, 0, sizeof *error); error->majorError = ERR_SERVER_UNREACHABLE; }
    return 1;
}

int flxActBorrowReturn(const char *fulfillmentId, const char *server, ActivationError *error)
{
    if (error) { memset(error, 0, sizeof *error); error->majorError = ERR_NO_LICENSE; }
    return 1;
}

int flxActBorrowTSViewCreate(void **context, int *fulfillmentCount)
{
    BorrowView *view = calloc(1, sizeof(BorrowView));
    if (!view) return 1;
    *context = view;
    *fulfillmentCount = view->count;
    return 0;
}

int flxActBorrowTSViewFRAttributeGet(void *context, int index, int attribute, const char **buffer, int *length)
{
    *buffer = NULL;
    *length = 0;
    return 1;
}

int flxActBorrowTSViewDelete(void *context)
{
    free(context);
    return 0;
}

const char *GetBorrowedDetails(const char *productId) { return NULL; }

const char *BorrowFRAttributeGet(void *context, int index, int attribute, int *length)
{
    *length = 0;
    return NULL;
}

/* Checkout jobs */

int FNP_InitHandle(void **initHandle)
{
    *initHandle = calloc(1, 1);
    return *initHandle ? JOB_SUCCESS : JOB_FAILED;
}

int FNP_CleanupHandle(void *initHandle)
{
    free(initHandle);
    return JOB_SUCCESS;
}

int FNP_CreateJob(void **job)
{
    *job = calloc(1, sizeof(Job));
    return *job ? JOB_SUCCESS : JOB_FAILED;
}

int FNP_FreeJob(void *job)
{
    if (!job) return JOB_HANDLE_NULL;
    free(job);
    return JOB_SUCCESS;
}

int FNP_SetAttr(void *job, const char *licensePath)
{
    if (!job) return JOB_HANDLE_NULL;
    copyText(((Job *)job)->licensePath, sizeof ((Job *)job)->licensePath, licensePath);
    return JOB_SUCCESS;
}

int SetAttrForLicenseSearch(void *job, int isNetwork)
{
    if (!job) return JOB_HANDLE_NULL;
    ((Job *)job)->isNetwork = isNetwork;
    return JOB_SUCCESS;
}

static int jobRefuses(Job *job, const char *feature, const char *version)
{
    if (job->isNetwork && job->licensePath[0])
        snprintf(job->error, sizeof job->error, "No licence server answered at %s for %s %s.", job->licensePath, feature, version ? version : "");
    else
        snprintf(job->error, sizeof job->error, "No licence for %s %s is held in trusted storage on this computer.", feature, version ? version : "");
    return JOB_FAILED;
}

int FNP_checkout(void *job, const char *feature, const char *version, int count, void **serverVendorData)
{
    if (!job) return JOB_HANDLE_NULL;
    if (!feature) return JOB_POINTER_NULL;
    if (serverVendorData) *serverVendorData = NULL;
    return jobRefuses(job, feature, version);
}

int FNP_checkin(void *job, const char *feature)
{
    if (!job) return JOB_HANDLE_NULL;
    if (!feature) return JOB_POINTER_NULL;
    snprintf(((Job *)job)->error, sizeof ((Job *)job)->error, "%s is not checked out.", feature);
    return JOB_FAILED;
}

int FNP_heartbeat(void *job)
{
    if (!job) return JOB_HANDLE_NULL;
    copyText(((Job *)job)->error, sizeof ((Job *)job)->error, "No licence is checked out.");
    return JOB_FAILED;
}

const char *FNP_errstring(void *job)
{
    return job ? ((Job *)job)->error : NULL;
}

int FNP_perror(void *job, const char *prefix)
{
    if (!job) return JOB_HANDLE_NULL;
    fprintf(stderr, "%s: %s\n", prefix ? prefix : "", ((Job *)job)->error);
    return JOB_SUCCESS;
}

/* The wrapper declares an integer result here; no version text is handed out. */
int FNP_GetVersion(void) { return JOB_SUCCESS; }

int GetLicenseDetailsOfVersion(void *job, const char *feature, const char *version, int *used, int *total)
{
    *used = 0;
    *total = 0;
    if (!job || !feature) return 0;
    jobRefuses(job, feature, version);
    return 0;
}

int GetLicenseDetails(void *job, const char *feature, const char *version, int *used, int *total, const char **details)
{
    *details = NULL;
    return GetLicenseDetailsOfVersion(job, feature, version, used, total);
}

const char *GetUserList(void *job, const char *feature)
{
    if (job && feature) jobRefuses(job, feature, NULL);
    return NULL;
}
