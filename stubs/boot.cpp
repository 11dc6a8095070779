// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the boot
// phase and mode, reboot and shutdown, the boot server and its shell commands.
#include "cndexlink.h"
#include <sstream>

enum { BOOT_EMERGENCY_MODE = 1, BOOT_RUN_MODE = 2 };
const int EMERG_BOOT_CODE = 2001;
static SHORT phase = BOOT_RUN_MODE, next_mode = BOOT_RUN_MODE, ack_go = 0, end_session = 0, dos_status = 0;

CNDEX_API SHORT BootPhaseEnquiry_C(SHORT UserSession, SHORT* pPhase, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pPhase = phase;
    OK();
}

CNDEX_API SHORT BootMode_C(SHORT UserSession, SHORT Mode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(Mode == BOOT_EMERGENCY_MODE || Mode == BOOT_RUN_MODE);
    next_mode = Mode;
    OK();
}

// boots in the mode BootMode_C chose; an emergency boot puts every process in EMERG
CNDEX_API SHORT BootReboot_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    phase = next_mode;
    boot_id++;
    ack_go = end_session = 0;
    shut_down = false;
    for (int p = 1; p <= cfg::NUM_PROCESSES; p++) {
        procs[p].status = phase == BOOT_EMERGENCY_MODE ? EMERG : IDLE;
        current_emerg[p] = Record();
        if (phase == BOOT_EMERGENCY_MODE) record(KIND_EMERG, p, EMERG_BOOT_CODE, "process " + std::to_string(p) + " in emergency boot", EMERG);
    }
    OK();
}

CNDEX_API SHORT BootShutDown_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    end_session = 1;
    shut_down = true;
    OK();
}

CNDEX_API SHORT BootStatus_C(SHORT UserSession, SHORT* pPhase, SHORT* pAckGo, SHORT* pEndSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pPhase = phase;
    *pAckGo = ack_go;
    *pEndSession = end_session;
    OK();
}

CNDEX_API SHORT BootAckGo_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ack_go = 1;
    OK();
}

CNDEX_API SHORT BootEnterServer_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    session_of(UserSession)->server = true;
    OK();
}

CNDEX_API SHORT BootLeaveServer_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    session_of(UserSession)->server = false;
    OK();
}

// MD, RD, DEL path; COPY, REN path newpath: drive paths, run by the file calls' own code
CNDEX_API SHORT BootDOSCmd_C(SHORT UserSession, const char* pBuffer, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(session_of(UserSession)->server);
    std::istringstream in(pBuffer);
    std::string verb, args[3];
    in >> verb >> args[0] >> args[1] >> args[2];
    for (char& ch : verb) ch = (char)toupper((unsigned char)ch);
    const char* verbs[5] = {"MD", "RD", "DEL", "COPY", "REN"};
    int op = 0;
    while (op < 5 && verb != verbs[op]) op++;
    ARG(op < 5 && !args[0].empty() && args[1].empty() == (op < OP_COPY) && args[2].empty());
    std::string from, to;
    int level = session_of(UserSession)->level;
    bool done = resolve_path(level, args[0], from) && (op < OP_COPY || resolve_path(level, args[1], to)) &&
                file_op((FileOp)op, from, to);
    dos_status = done ? 0 : 1;
    OK();
}

CNDEX_API SHORT BootDOSStatus_C(SHORT UserSession, SHORT* pStatus, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pStatus = dos_status;
    OK();
}
