// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the four
// message kinds with their current messages and histories, and the log.
#include "cndexlink.h"

static int next_seq = 1;
// colour of a log line per kind: emergency, error, log (warnings), anomaly
static const int16_t LOG_COLORS[4] = {1, 2, 3, 4};

static Record stamped(int process, int code, const std::string& text, int info) {
    Record rec;
    rec.boot = boot_id; rec.time = controller_time(); rec.seq = next_seq++;
    rec.code = code; rec.process = process; rec.info = info; rec.text = text;
    return rec;
}

// the log's line for an event of any kind; its record's info is that kind
static void log_line(MsgKind kind, int process, int code, const std::string& text) {
    history[KIND_LOG].push_back(stamped(process, code, text, kind));
    log_lines.push_back({LOG_COLORS[kind], text});
}

Record& record(MsgKind kind, int process, int code, const std::string& text, int info) {
    Record rec = stamped(process, code, text, info);
    history[kind].push_back(rec);
    log_line(kind, process, code, text);
    if (kind == KIND_ERROR) return current_error[process] = rec;
    if (kind == KIND_EMERG) return current_emerg[process] = rec;
    anomaly_unread = true;
    return current_anomaly = rec;
}

void warn(const std::string& text) {
    last_warning = text;
    log_line(KIND_LOG, 0, 0, text);
}

// ****************************************
// reading the messages
// ****************************************
struct SYSTEMTIME_CNDEX { uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds; };
// MSG_EMERGENCY, MSG_ERROR, MSG_LOGS and MSG_ANOMALY share this shape: the four ints at 24 hold the
// code, then Process and Proc_Err (or Comando, SubCom), Err_info or Linea at 28
struct MSG_RECORD { uint32_t BootID; SYSTEMTIME_CNDEX SystemTime; uint32_t UnIdSeq, Code; uint16_t Process, Extra; uint8_t FormatTxt[148]; };
static_assert(sizeof(MSG_RECORD) == 180, "MSG_* records are 180 bytes");

static void fill(const Record& r, MsgKind kind, MSG_RECORD* out) {
    MSG_RECORD m = {};
    m.BootID = r.boot;
    if (r.boot) {
        m.SystemTime = {(uint16_t)(r.time.tm_year + 1900), (uint16_t)(r.time.tm_mon + 1), (uint16_t)r.time.tm_wday,
                        (uint16_t)r.time.tm_mday, (uint16_t)r.time.tm_hour, (uint16_t)r.time.tm_min, (uint16_t)r.time.tm_sec, 0};
    }
    m.UnIdSeq = r.seq;
    m.Code = r.code;
    if (kind == KIND_EMERG || kind == KIND_ERROR) {
        m.Process = (uint16_t)r.process;
        m.Extra = kind == KIND_EMERG ? (uint16_t)r.info : 0;
    } else
        memcpy(&m.Process, &r.info, 4);
    put_text(m.FormatTxt, 148, r.text);
    *out = m;
}

// ReadMode 0 counts RecNum from the oldest record, 1 from the newest
static SHORT read_history(MsgKind kind, INT ReadMode, INT RecNum, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    const std::vector<Record>& h = history[kind];
    ARG((ReadMode == 0 || ReadMode == 1) && RecNum >= 1 && RecNum <= (int)h.size());
    fill(h[ReadMode == 0 ? RecNum - 1 : h.size() - RecNum], kind, pData);
    OK();
}

CNDEX_API SHORT ReadHistoryEmergMsg_C(SHORT UserSession, INT ReadMode, INT RecNum, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return read_history(KIND_EMERG, ReadMode, RecNum, pData, pErrClass, pErrNum);
}

CNDEX_API SHORT ReadHistoryErrorMsg_C(SHORT UserSession, INT ReadMode, INT RecNum, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return read_history(KIND_ERROR, ReadMode, RecNum, pData, pErrClass, pErrNum);
}

CNDEX_API SHORT ReadHistoryLogMsg_C(SHORT UserSession, INT NoHistory, INT ReadMode, INT RecNum, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return read_history(KIND_LOG, ReadMode, RecNum, pData, pErrClass, pErrNum);
}

CNDEX_API SHORT ReadHistoryAnomalyMsg_C(SHORT UserSession, INT ReadMode, INT RecNum, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return read_history(KIND_ANOMALY, ReadMode, RecNum, pData, pErrClass, pErrNum);
}

// FileType 1..4: emergency, error, log, anomaly
CNDEX_API SHORT ResetHistory_C(SHORT UserSession, INT FileType, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(FileType >= 1 && FileType <= 4);
    history[FileType - 1].clear();
    OK();
}

CNDEX_API SHORT CheckHistory_C(SHORT UserSession, INT* pThisBootMsgCounter, INT* pAllBootMsgCounter, INT* pThisBootID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    for (int k = 0; k < cfg::NUM_MSG_KINDS; k++) {
        pThisBootMsgCounter[k] = 0;
        for (const Record& r : history[k]) pThisBootMsgCounter[k] += r.boot == boot_id;
        pAllBootMsgCounter[k] = (INT)history[k].size();
    }
    *pThisBootID = boot_id;
    OK();
}

CNDEX_API SHORT ReadCurrentErrorMsg_C(SHORT UserSession, SHORT Process, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    fill(current_error[Process], KIND_ERROR, pData);
    OK();
}

CNDEX_API SHORT ReadCurrentEmergMsg_C(SHORT UserSession, SHORT Process, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    fill(current_emerg[Process], KIND_EMERG, pData);
    OK();
}

CNDEX_API SHORT ReadCurrentAnomalyMsg_C(SHORT UserSession, MSG_RECORD* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    fill(current_anomaly, KIND_ANOMALY, pData);
    OK();
}

// the current anomaly, marked read: SegDati the memory area, OffDati the offset
CNDEX_API SHORT ReadAnomalyMsg_C(SHORT UserSession, SHORT* pCurLogEnv, SHORT* pCurLogTask, SHORT* pLevel, SHORT* pModule, SHORT* pErr, SHORT* pActiveInt, SHORT* pSegDati, INT* pOffDati, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pCurLogEnv = *pCurLogTask = *pLevel = *pModule = *pActiveInt = 0;
    *pErr = (SHORT)current_anomaly.code;
    *pSegDati = (SHORT)current_anomaly.process;
    *pOffDati = current_anomaly.info;
    anomaly_unread = false;
    OK();
}

struct ERR_MSG { uint8_t Msg1[40], Msg2[40], Msg3[40], Msg4[40]; };

// the process's current error: text, block, program, code
CNDEX_API SHORT ReadErrMsg_C8(SHORT UserSession, SHORT Process, ERR_MSG* pSysErrMsg, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    const Record& r = current_error[Process];
    put_text(pSysErrMsg->Msg1, 40, r.text);
    put_text(pSysErrMsg->Msg2, 40, r.block);
    put_text(pSysErrMsg->Msg3, 40, r.program);
    put_text(pSysErrMsg->Msg4, 40, r.code ? std::to_string(r.code) : "");
    OK();
}

CNDEX_API SHORT ReadWarningMsg_C(SHORT UserSession, uint8_t* pWarningMsg, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    put_text(pWarningMsg, 130, last_warning);
    OK();
}

CNDEX_API SHORT CheckLogMsg_C(SHORT UserSession, SHORT* pNumMsgLog, SHORT* pSysAnomaly, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pNumMsgLog = (SHORT)log_lines.size();
    *pSysAnomaly = anomaly_unread ? 1 : 0;
    OK();
}

// MsgIndex counts from 0
CNDEX_API SHORT ReadLogMsg_C(SHORT UserSession, SHORT MsgIndex, SHORT* pStringColor, uint8_t* pBuffer, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(MsgIndex >= 0 && MsgIndex < (int)log_lines.size());
    *pStringColor = log_lines[MsgIndex].color;
    put_text(pBuffer, 130, log_lines[MsgIndex].text);
    OK();
}
