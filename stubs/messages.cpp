// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the four
// message kinds with their current messages and histories, and the log.
#include "cndexlink.h"

static int next_seq = 1;
// colour of a log line per kind: emergency, error, log (warnings), anomaly
static const int16_t LOG_COLORS[4] = {1, 2, 3, 4};

static void log_line(MsgKind kind, int process, int code, const std::string& text) {
    Record rec;
    rec.boot = boot_id; rec.time = controller_time(); rec.seq = next_seq++;
    rec.code = code; rec.process = process; rec.info = kind; rec.text = text;
    history[KIND_LOG].push_back(rec);
    log_lines.push_back({LOG_COLORS[kind], text});
}

Record& record(MsgKind kind, int process, int code, const std::string& text, int info) {
    Record rec;
    rec.boot = boot_id; rec.time = controller_time(); rec.seq = next_seq++;
    rec.code = code; rec.process = process; rec.info = info; rec.text = text;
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
