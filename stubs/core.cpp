// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): sessions,
// identity and clock.
#include "cndexlink.h"

bool enter(SHORT s) {
    if (!session_of(s)) return false;
    for (int p = 1; p <= cfg::NUM_PROCESSES; p++) run_due(p);
    return true;
}

CNDEX_API SHORT OpenSession_C(const uint8_t* RemoteName, SHORT* pUserSession, INT* pErrClass, INT* pErrNum) {
    Session ses;
    ses.name = (const char*)RemoteName;
    sessions.push_back(ses);
    *pUserSession = (SHORT)sessions.size();
    OK();
}

CNDEX_API SHORT CloseSession_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    sessions[UserSession - 1].open = false;
    OK();
}

CNDEX_API SHORT GetCodeNumber_C(SHORT UserSession, uint8_t* pCodeNumber, uint8_t* pSwVersion, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    // the wrapper allocates 21 bytes for each
    put_text(pCodeNumber, 21, cfg::CODE_NUMBER);
    put_text(pSwVersion, 21, cfg::SW_VERSION);
    OK();
}

CNDEX_API SHORT GetOptions_C(SHORT UserSession, uint8_t* pOption, uint8_t* pSecurLevel, uint8_t* pSwVersion, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    memcpy(pOption, cfg::OPTIONS, cfg::NUM_OPTIONS);
    memcpy(pSecurLevel, cfg::OPTION_LEVELS, cfg::NUM_OPTIONS);
    put_text(pSwVersion, 21, cfg::SW_VERSION);
    OK();
}

CNDEX_API SHORT GetHWKey_C(SHORT UserSession, uint8_t* pHwKey, uint8_t* pSecurLevel, uint8_t* pRelease, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    memcpy(pHwKey, cfg::HWKEY, cfg::NUM_HWKEY);
    pSecurLevel[0] = (uint8_t)session_of(UserSession)->level;
    memcpy(pRelease, cfg::RELEASE, cfg::NUM_RELEASE);
    OK();
}

CNDEX_API SHORT GetProcessConfNum_C(SHORT UserSession, uint8_t* pProcessconfNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pProcessconfNum = cfg::NUM_PROCESSES;
    OK();
}

// AxisId 0 lists every axis, 1..NUM_AXES one; pNumAxes comes in as room and goes out as the count
CNDEX_API SHORT GetAxesInfo3_C(SHORT UserSession, SHORT AxisId, SHORT* pNumAxes, SHORT* pAxOwnerList, uint8_t* pAxNameList, SHORT* pAxType, SHORT* pAxInterface, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(AxisId >= 0 && AxisId <= cfg::NUM_AXES);
    int first = AxisId == 0 ? 0 : AxisId - 1, count = AxisId == 0 ? cfg::NUM_AXES : 1;
    ARG(*pNumAxes >= count);
    for (int i = 0; i < count; i++) {
        const cfg::Axis& a = cfg::AXES[first + i];
        pAxOwnerList[i] = a.process;
        pAxNameList[i] = (uint8_t)a.name;
        pAxType[i] = a.type;
        pAxInterface[i] = a.iface;
    }
    *pNumAxes = (SHORT)count;
    OK();
}

CNDEX_API SHORT GetDateTime_C(SHORT UserSession, SHORT* pYear, SHORT* pMonth, SHORT* pDay, SHORT* pHour, SHORT* pMinute, SHORT* pSecond, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    struct tm t = controller_time();
    *pYear = (SHORT)(t.tm_year + 1900);
    *pMonth = (SHORT)(t.tm_mon + 1);
    *pDay = (SHORT)t.tm_mday;
    *pHour = (SHORT)t.tm_hour;
    *pMinute = (SHORT)t.tm_min;
    *pSecond = (SHORT)t.tm_sec;
    OK();
}

CNDEX_API SHORT SetDateTime_C(SHORT UserSession, SHORT Year, SHORT Month, SHORT Day, SHORT Hour, SHORT Minute, SHORT Second, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    struct tm t = {};
    t.tm_year = Year - 1900;
    t.tm_mon = Month - 1;
    t.tm_mday = Day;
    t.tm_hour = Hour;
    t.tm_min = Minute;
    t.tm_sec = Second;
    t.tm_isdst = -1;
    time_t when = mktime(&t);
    // mktime normalizes an impossible date, so the fields no longer match what was asked
    ARG(when != (time_t)-1 && t.tm_year == Year - 1900 && t.tm_mon == Month - 1 && t.tm_mday == Day &&
        t.tm_hour == Hour && t.tm_min == Minute && t.tm_sec == Second);
    clock_offset = (long long)when - (long long)time(nullptr);
    OK();
}

CNDEX_API SHORT GetSysTick_C(SHORT UserSession, double* pSysTick, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pSysTick = now_ms();
    OK();
}
