// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): processes,
// the block interpreter shared by MDI, part programs and DNC, overrides and jog, NC status.
#include "cndexlink.h"
#include <cctype>
#include <sstream>

const int NC_ERR_UNKNOWN_WORD = 1001;

int axis_index(int process, char name) {
    for (int i = 0; i < cfg::NUM_AXES; i++)
        if (cfg::AXES[i].process == process && cfg::AXES[i].name == name) return i;
    return -1;
}

double total_offset(int process, int axis) {
    int origin = procs[process].origin;
    return origin >= 1 && origin <= (int)origin_table2.size() ? origin_table2[origin - 1].AxisVal[axis] : 0.0;
}

// words: a letter and a signed decimal each; (text) a message; "NAME" a marker
bool parse_block(int process, const std::string& line, Block& b, std::string& err) {
    size_t i = 0;
    while (i < line.size()) {
        char ch = line[i];
        if (isspace((unsigned char)ch)) { i++; continue; }
        if (ch == '(' || ch == '"') {
            size_t end = line.find(ch == '(' ? ')' : '"', i + 1);
            if (end == std::string::npos) { err = line.substr(i); return false; }
            (ch == '(' ? b.msg : b.marker) = line.substr(i + 1, end - i - 1);
            b.has_msg |= ch == '(';
            i = end + 1;
            continue;
        }
        size_t start = i++;
        char letter = (char)toupper((unsigned char)ch);
        size_t num = i;
        if (i < line.size() && (line[i] == '+' || line[i] == '-')) i++;
        size_t digits = i;
        while (i < line.size() && (isdigit((unsigned char)line[i]) || line[i] == '.')) i++;
        if (i == digits || !(strchr("GMTSFHN", letter) || axis_index(process, letter) >= 0) || !isalpha((unsigned char)ch)) {
            while (i < line.size() && !isspace((unsigned char)line[i])) i++;
            err = line.substr(start, i - start);
            return false;
        }
        b.words.push_back({letter, atof(line.substr(num, i - num).c_str())});
    }
    return true;
}

bool exec_block(int process, const std::string& line, int line_no) {
    ProcState& pr = procs[process];
    Block b;
    std::string err;
    if (!parse_block(process, line, b, err)) {
        pr.status = ERRO;
        Record& rec = record(KIND_ERROR, process, NC_ERR_UNKNOWN_WORD, "unknown word " + err);
        rec.block = line;
        rec.program = line_no ? pr.prog_name : "";
        return false;
    }
    std::vector<int16_t> g, m;
    for (const Word& w : b.words) {
        int axis = axis_index(process, w.letter);
        if (axis >= 0) axis_pos[axis] = w.value;
        else if (w.letter == 'G') {
            g.push_back((int16_t)w.value);
            if (w.value >= 54 && w.value <= 59) pr.origin = (int)w.value - 53;
        } else if (w.letter == 'M') {
            m.push_back((int16_t)w.value);
            if (w.value == 6) pr.atool = pr.ptool;
        } else if (w.letter == 'T') pr.ptool = w.value;
        else if (w.letter == 'S') pr.speed = w.value;
        else if (w.letter == 'F') pr.feed = w.value;
        else if (w.letter == 'H') pr.hoff = (int)w.value;
    }
    if (!g.empty()) pr.gcodes = g;
    if (!m.empty()) pr.mcodes = m;
    if (b.has_msg) pr.msg = b.msg;
    if (!b.marker.empty()) {
        pr.markers_passed++;
        pr.marker_name = b.marker;
        pr.marker_line = line_no;
        pr.since_marker = 0;
    } else pr.since_marker++;
    return true;
}

void load_program(int process, const std::string& name, const std::string& text) {
    ProcState& pr = procs[process];
    pr.prog_name = name;
    pr.lines.clear();
    std::istringstream in(text);
    std::string line;
    while (std::getline(in, line)) {
        if (!line.empty() && line.back() == '\r') line.pop_back();
        pr.lines.push_back(line);
    }
    pr.cur = 0;
    pr.msg.clear();
    pr.markers_passed = pr.marker_line = pr.since_marker = 0;
    pr.marker_name.clear();
    pr.status = IDLE;
}

// runs the next block of the active program; the run ends at its last block or an NC error
static void step(int process) {
    ProcState& pr = procs[process];
    if (pr.cur < (int)pr.lines.size()) {
        pr.cur++;
        exec_block(process, pr.lines[pr.cur - 1], pr.cur);
    }
    if (pr.status == CYCLE && pr.cur >= (int)pr.lines.size()) pr.status = IDLE;
}

void run_due(int process) {
    ProcState& pr = procs[process];
    double now = now_ms();
    while (pr.status == CYCLE && pr.next_due <= now) {
        step(process);
        pr.next_due += BLOCK_MS;
    }
}

// process commands are refused in an emergency boot and after a shutdown
static bool locked(int process) {
    return shut_down || procs[process].status == EMERG;
}

CNDEX_API SHORT SelectProcess_C(SHORT UserSession, SHORT Process, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    session_of(UserSession)->process = Process;
    OK();
}

CNDEX_API SHORT GetSelectedProcess_C(SHORT UserSession, SHORT* pProcNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pProcNum = session_of(UserSession)->process;
    OK();
}

CNDEX_API SHORT SetProcessMode_C(SHORT UserSession, SHORT Process, SHORT Mode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(!locked(Process) && Mode >= MDI && Mode <= HOME);
    procs[Process].mode = Mode;
    OK();
}

CNDEX_API SHORT SetMdiString_C(SHORT UserSession, SHORT Process, const uint8_t* pMdiString, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(!locked(Process));
    procs[Process].mdi = (const char*)pMdiString;
    OK();
}

// Cmd 1 starts in the process's mode, Cmd 0 stops
static SHORT cycle(SHORT Process, SHORT Cmd, bool to_end, INT* pErrClass, INT* pErrNum) {
    PROC(Process);
    ARG(!locked(Process) && (Cmd == 0 || Cmd == 1));
    ProcState& pr = procs[Process];
    if (Cmd == 0) {
        pr.status = IDLE;
        OK();
    }
    if (pr.mode == AUTO || pr.mode == SEMI) {
        ARG(!pr.lines.empty());
        if (pr.cur >= (int)pr.lines.size()) pr.cur = 0;
    }
    if (pr.mode == INCJOG) ARG(axis_index(Process, (char)pr.ax_sel) >= 0);
    pr.status = IDLE;
    if (pr.mode == MDI) exec_block(Process, pr.mdi, 0);
    else if (pr.mode == SEMI) step(Process);
    else if (pr.mode == INCJOG) axis_pos[axis_index(Process, (char)pr.ax_sel)] += pr.jog_dir ? -pr.jog_incr : pr.jog_incr;
    else if (pr.mode == AUTO) {
        pr.status = CYCLE;
        pr.next_due = now_ms() + BLOCK_MS;
        while (to_end && pr.status == CYCLE) step(Process);
    }
    OK();
}

CNDEX_API SHORT Cycle_C(SHORT UserSession, SHORT Process, SHORT Cmd, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return cycle(Process, Cmd, false, pErrClass, pErrNum);
}

CNDEX_API SHORT SyncroCycle_C(SHORT UserSession, SHORT Process, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return cycle(Process, 1, true, pErrClass, pErrNum);
}

CNDEX_API SHORT Hold_C(SHORT UserSession, SHORT Process, SHORT Cmd, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(!locked(Process) && (Cmd == 0 || Cmd == 1));
    ProcState& pr = procs[Process];
    if (Cmd == 1 && pr.status == CYCLE) {
        pr.status = HOLDA;
        pr.held_left = std::max(0.0, pr.next_due - now_ms());
    } else if (Cmd == 0 && pr.status == HOLDA) {
        pr.status = CYCLE;
        pr.next_due = now_ms() + pr.held_left;
    } else
        warn("hold on process " + std::to_string(Process) + " not in cycle");
    OK();
}

CNDEX_API SHORT Reset_C(SHORT UserSession, SHORT Process, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(!locked(Process));
    procs[Process].status = IDLE;
    procs[Process].cur = 0;
    current_error[Process] = Record();
    OK();
}

// ****************************************
// overrides, jog, RCM and UAS, homing
// ****************************************
static SHORT set_override(SHORT UserSession, SHORT Process, SHORT value, int16_t ProcState::*field, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(value >= 0 && value <= 200);
    procs[Process].*field = value;
    OK();
}

CNDEX_API SHORT SetFeedRateOver_C(SHORT UserSession, SHORT Process, SHORT FeedRateOver, INT* pErrClass, INT* pErrNum) {
    return set_override(UserSession, Process, FeedRateOver, &ProcState::feed_ov, pErrClass, pErrNum);
}

CNDEX_API SHORT SetFeedRapidOver_C(SHORT UserSession, SHORT Process, SHORT FeedRapidOver, INT* pErrClass, INT* pErrNum) {
    return set_override(UserSession, Process, FeedRapidOver, &ProcState::rapid_ov, pErrClass, pErrNum);
}

CNDEX_API SHORT SetSpeedRateOver_C(SHORT UserSession, SHORT Process, SHORT SpeedRateOver, INT* pErrClass, INT* pErrNum) {
    return set_override(UserSession, Process, SpeedRateOver, &ProcState::speed_ov, pErrClass, pErrNum);
}

CNDEX_API SHORT SetFeedManOver_C(SHORT UserSession, SHORT Process, SHORT FeedManOver, SHORT Direction, INT* pErrClass, INT* pErrNum) {
    return set_override(UserSession, Process, FeedManOver, &ProcState::man_ov, pErrClass, pErrNum);
}

// Direction 0 moves the jogged axis forward, 1 back
CNDEX_API SHORT SetManMovDirection_C(SHORT UserSession, SHORT Process, SHORT Direction, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(Direction == 0 || Direction == 1);
    procs[Process].jog_dir = (uint8_t)Direction;
    OK();
}

CNDEX_API SHORT SelectProcAxis_C(SHORT UserSession, SHORT Process, uint8_t AxisName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(axis_index(Process, (char)AxisName) >= 0);
    procs[Process].ax_sel = AxisName;
    OK();
}

CNDEX_API SHORT SetVarJOG_C(SHORT UserSession, SHORT Process, double Value, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    procs[Process].jog_incr = Value;
    OK();
}

CNDEX_API SHORT GetVarJOG_C(SHORT UserSession, SHORT Process, double* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    *pValue = procs[Process].jog_incr;
    OK();
}

CNDEX_API SHORT SetVarRCM_C(SHORT UserSession, SHORT Process, SHORT Mode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(Mode == 0 || Mode == 1);
    procs[Process].rcm = (uint8_t)Mode;
    OK();
}

CNDEX_API SHORT GetVarRCM_C(SHORT UserSession, SHORT Process, uint8_t* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    *pValue = procs[Process].rcm;
    OK();
}

CNDEX_API SHORT SetVarUAS_C(SHORT UserSession, SHORT Process, SHORT Mode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(Mode == 0 || Mode == 1);
    if (procs[Process].rcm) FAIL(ERR_UAS_DISABLED_WHEN_RCM_ON);
    procs[Process].uas = (uint8_t)Mode;
    OK();
}

CNDEX_API SHORT AxesRef_C(SHORT UserSession, SHORT Process, SHORT NumAx, const uint8_t* pAxisName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(!locked(Process) && NumAx >= 0 && NumAx <= (int)strlen((const char*)pAxisName));
    for (int i = 0; i < NumAx; i++) ARG(axis_index(Process, (char)pAxisName[i]) >= 0);
    for (int i = 0; i < NumAx; i++) axis_pos[axis_index(Process, (char)pAxisName[i])] = 0;
    OK();
}

// ****************************************
// NC status
// ****************************************
struct GETINTDATA { uint8_t AxisName, mode; double position, TotalOffset; };
struct GETINFO1DATA {
    uint8_t status, substatus, mode_select, jog_dir; uint16_t speed_ov, feed_ov, rap_feed_ov, man_feed_ov;
    double jog_incr; uint8_t num_ax_sel; uint8_t ax_sel[9]; double actual_tool, progr_tool;
    uint16_t actual_tool_off, progr_tool_off; double real_speed, progr_speed, progr_feed, rapid_feed, real_feed;
    uint16_t feed_mis_unit; uint8_t main_progr_name[55];
    uint8_t dry_run, rapid_override, disable_slashed_blk, optional_stop, force_rapid_feed, auto_jog_ret, block_retrace;
    uint32_t last_nc_error;
};
struct GETINFO2DATA {
    uint16_t StatusWord; float Urp; double ActTool; uint16_t ActOffset; double ProgTool; uint16_t ProgOffset, M_Status;
    int16_t M_Value[16]; uint8_t Ax1Name; double Ax1Offset; uint8_t Ax2Name; double Ax2Offset; double Radius;
};
struct PROCDATA { uint16_t Mode, Status, SubStatus; };
struct AX_ORIG_NUM { uint8_t AxisName, OriginNumber; uint16_t OriginFlag; };
static_assert(sizeof(GETINTDATA) == 24 && sizeof(GETINFO1DATA) == 176 && sizeof(GETINFO2DATA) == 104, "as in Cndex.vb");
static_assert(sizeof(PROCDATA) == 6 && sizeof(AX_ORIG_NUM) == 4, "as in Cndex.vb");
enum { PROGPOS = 1, INTPOS = 2, TRANSDPOS = 3, ERRPOS = 4 };

// the process's axes in id order, or the one named
static std::vector<int> axes_of(int process, uint8_t name) {
    std::vector<int> out;
    for (int i = 0; i < cfg::NUM_AXES; i++)
        if (cfg::AXES[i].process == process && (name == 0 || cfg::AXES[i].name == (char)name)) out.push_back(i);
    return out;
}

CNDEX_API SHORT GetAxesPosition_C8(SHORT UserSession, SHORT Process, uint8_t AxisName, SHORT Selector, SHORT* pNumAxis, GETINTDATA* pIntPos, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    std::vector<int> axes = axes_of(Process, AxisName);
    ARG(!axes.empty() && Selector >= PROGPOS && Selector <= ERRPOS && *pNumAxis >= (int)axes.size());
    for (size_t i = 0; i < axes.size(); i++) {
        double off = total_offset(Process, axes[i]);
        pIntPos[i].AxisName = (uint8_t)cfg::AXES[axes[i]].name;
        pIntPos[i].mode = 0;
        pIntPos[i].TotalOffset = off;
        pIntPos[i].position = Selector == PROGPOS ? axis_pos[axes[i]] : Selector == ERRPOS ? 0.0 : axis_pos[axes[i]] + off;
    }
    *pNumAxis = (SHORT)axes.size();
    OK();
}

CNDEX_API SHORT GetNcInfo1_C8(SHORT UserSession, SHORT Process, GETINFO1DATA* pGetInfo, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    const ProcState& pr = procs[Process];
    GETINFO1DATA d = {};
    d.status = (uint8_t)pr.status;
    d.substatus = (uint8_t)pr.substatus;
    d.mode_select = (uint8_t)pr.mode;
    d.jog_dir = pr.jog_dir;
    d.speed_ov = pr.speed_ov;
    d.feed_ov = pr.feed_ov;
    d.rap_feed_ov = pr.rapid_ov;
    d.man_feed_ov = pr.man_ov;
    d.jog_incr = pr.jog_incr;
    d.num_ax_sel = pr.ax_sel ? 1 : 0;
    d.ax_sel[0] = pr.ax_sel;
    d.actual_tool = pr.atool;
    d.progr_tool = pr.ptool;
    d.actual_tool_off = d.progr_tool_off = (uint16_t)pr.hoff;
    d.progr_speed = pr.speed;
    d.real_speed = pr.speed * pr.speed_ov / 100;
    d.progr_feed = pr.feed;
    d.real_feed = pr.feed * pr.feed_ov / 100;
    d.rapid_feed = cfg::RAPID_FEED * pr.rapid_ov / 100;
    put_text(d.main_progr_name, sizeof d.main_progr_name, pr.prog_name);
    d.last_nc_error = (uint32_t)current_error[Process].code;
    *pGetInfo = d;
    OK();
}

CNDEX_API SHORT GetNcInfo2_C8(SHORT UserSession, SHORT Process, GETINFO2DATA* pGetInfo, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    const ProcState& pr = procs[Process];
    GETINFO2DATA d = {};
    d.StatusWord = (uint16_t)pr.status;
    d.ActTool = pr.atool;
    d.ProgTool = pr.ptool;
    d.ActOffset = d.ProgOffset = (uint16_t)pr.hoff;
    d.M_Status = (uint16_t)std::min<size_t>(pr.mcodes.size(), 16);
    for (int i = 0; i < d.M_Status; i++) d.M_Value[i] = pr.mcodes[i];
    std::vector<int> axes = axes_of(Process, 0);
    d.Ax1Name = (uint8_t)cfg::AXES[axes[0]].name;
    d.Ax1Offset = total_offset(Process, axes[0]);
    d.Ax2Name = (uint8_t)cfg::AXES[axes[1]].name;
    d.Ax2Offset = total_offset(Process, axes[1]);
    if (pr.hoff >= 1 && pr.hoff <= (int)offset_table2.size()) d.Radius = offset_table2[pr.hoff - 1].DiaVal[0].ValOrig / 2;
    *pGetInfo = d;
    OK();
}

CNDEX_API SHORT GetProcessStatus_C8(SHORT UserSession, SHORT Process, PROCDATA* pProcStat, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    pProcStat->Mode = (uint16_t)procs[Process].mode;
    pProcStat->Status = (uint16_t)procs[Process].status;
    pProcStat->SubStatus = (uint16_t)procs[Process].substatus;
    OK();
}

// the tool's name in tool table II, or its number where that name is empty
static std::string tool_name(double tool) {
    int rec = (int)tool;
    if (rec >= 1 && rec <= (int)tool_table2.size() && tool_table2[rec - 1].ToolName[0])
        return std::string((const char*)tool_table2[rec - 1].ToolName, strnlen((const char*)tool_table2[rec - 1].ToolName, 33));
    std::ostringstream out;
    out << tool;
    return out.str();
}

CNDEX_API SHORT GetToolNames_C(SHORT UserSession, SHORT Process, uint8_t* pTool, uint8_t* pProgTool, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    put_text(pTool, 35, tool_name(procs[Process].atool));
    put_text(pProgTool, 35, tool_name(procs[Process].ptool));
    OK();
}

static void put_codes(const std::vector<int16_t>& codes, int16_t* out, int count) {
    for (int i = 0; i < count; i++) out[i] = i < (int)codes.size() ? codes[i] : -1;
}

CNDEX_API SHORT GetGCode_C(SHORT UserSession, SHORT Process, int16_t* pGCode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    put_codes(procs[Process].gcodes, pGCode, cfg::NUM_GCODES);
    OK();
}

CNDEX_API SHORT GetMCode_C(SHORT UserSession, SHORT Process, int16_t* pMCode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    put_codes(procs[Process].mcodes, pMCode, cfg::NUM_MCODES);
    OK();
}

CNDEX_API SHORT GetAxOriginNum_C8(SHORT UserSession, SHORT Process, SHORT* pAxesNum, AX_ORIG_NUM* pAxOriginNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    std::vector<int> axes = axes_of(Process, 0);
    ARG(*pAxesNum >= (int)axes.size());
    for (size_t i = 0; i < axes.size(); i++) {
        pAxOriginNum[i].AxisName = (uint8_t)cfg::AXES[axes[i]].name;
        pAxOriginNum[i].OriginNumber = (uint8_t)procs[Process].origin;
        pAxOriginNum[i].OriginFlag = procs[Process].origin ? 1 : 0;
    }
    *pAxesNum = (SHORT)axes.size();
    OK();
}
