// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): CAN boards
// and CANopen nodes, monitor channels sampling variables and axes, custom events.
#include "cndexlink.h"
#include <deque>

// ****************************************
// CAN: boards 1..2, nodes 1..127
// ****************************************
enum { NMT_START = 1, NMT_STOP = 2, NMT_PRE_OPERATIONAL = 128, NMT_RESET_NODE = 129, NMT_RESET_COMM = 130 };
enum { NODE_STOPPED = 4, NODE_OPERATIONAL = 5, NODE_PRE_OPERATIONAL = 127 };
const uint16_t EMCY_SDO_CODE = 0x8100;                    // communication error
const uint8_t EMCY_SDO_REGISTER = 0x10;
struct EMCY_TYPE { uint16_t usEmcyErrCode; uint8_t usEmcyErrorReg; uint32_t SpecErrField; uint8_t reserved; };
static_assert(sizeof(EMCY_TYPE) == 12, "EMCY_TYPE is 12 bytes");
struct Node {
    SHORT state = NODE_PRE_OPERATIONAL;
    std::map<std::pair<int, int>, std::vector<uint8_t>> objects;   // (index, subindex)
    bool emergency = false;
    uint32_t spec = 0;
    bool console = false;
};
struct Board { bool init = false, started = false; int syncs = 0; Node nodes[128]; };
static Board boards[3];

#define BOARD(dev) ARG((dev) >= 1 && (dev) <= 2 && boards[dev].init && boards[dev].started)
#define NODE(dev, node) BOARD(dev); ARG((node) >= 1 && (node) <= 127)

CNDEX_API SHORT CANInit_C(SHORT UserSession, SHORT DevNum, SHORT TickNr, SHORT Inp1, SHORT Inp2, SHORT Out1, SHORT Out2, SHORT OffsDiagn, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(DevNum >= 1 && DevNum <= 2);
    boards[DevNum] = Board();
    boards[DevNum].init = true;
    OK();
}

// Cmd 1 starts the board, 0 stops it
CNDEX_API SHORT CANBoard_C(SHORT UserSession, SHORT DevNum, SHORT Cmd, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(DevNum >= 1 && DevNum <= 2 && boards[DevNum].init && (Cmd == 0 || Cmd == 1));
    boards[DevNum].started = Cmd == 1;
    OK();
}

CNDEX_API SHORT CANConsoleCfg_C(SHORT UserSession, SHORT DevNum, uint8_t idNode, SHORT InpOffs, SHORT OutOffs, SHORT TimeOut, uint8_t Sync, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    NODE(DevNum, idNode);
    boards[DevNum].nodes[idNode].console = true;
    OK();
}

CNDEX_API SHORT CANNMT_C(SHORT UserSession, SHORT DevNum, uint8_t idNode, SHORT Cmd, SHORT Timeout, uint8_t Sync, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    NODE(DevNum, idNode);
    Node& node = boards[DevNum].nodes[idNode];
    ARG(Cmd == NMT_START || Cmd == NMT_STOP || Cmd == NMT_PRE_OPERATIONAL || Cmd == NMT_RESET_NODE || Cmd == NMT_RESET_COMM);
    node.state = Cmd == NMT_START ? NODE_OPERATIONAL : Cmd == NMT_STOP ? NODE_STOPPED : NODE_PRE_OPERATIONAL;
    if (Cmd == NMT_RESET_NODE || Cmd == NMT_RESET_COMM) node.objects.clear();
    OK();
}

CNDEX_API SHORT CANSync_C(SHORT UserSession, SHORT DevNum, SHORT Timeout, uint8_t Sync, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    BOARD(DevNum);
    boards[DevNum].syncs++;
    OK();
}

// a failed SDO leaves an emergency on the node
static SHORT sdo_failed(Node& node, SHORT Index, uint8_t subIndex, INT* pErrClass, INT* pErrNum) {
    node.emergency = true;
    node.spec = (uint32_t)(uint16_t)Index * 256 + subIndex;
    FAIL(ERR_INVALID_PARAMETER);
}

CNDEX_API SHORT CANWriteSDO_C(SHORT UserSession, SHORT DevNum, uint8_t idNode, SHORT Index, uint8_t subIndex, SHORT Timeout, uint8_t Sync, const uint8_t* Data, SHORT* DataLen, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    NODE(DevNum, idNode);
    Node& node = boards[DevNum].nodes[idNode];
    ARG(*DataLen >= 0);
    if (node.state == NODE_STOPPED) return sdo_failed(node, Index, subIndex, pErrClass, pErrNum);
    node.objects[{(uint16_t)Index, subIndex}].assign(Data, Data + *DataLen);
    OK();
}

// DataLen comes in as the room in Data and goes out as the object's size
CNDEX_API SHORT CANReadSDO_C(SHORT UserSession, SHORT DevNum, uint8_t idNode, SHORT Index, uint8_t subIndex, SHORT Timeout, uint8_t Sync, uint8_t* Data, SHORT* DataLen, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    NODE(DevNum, idNode);
    Node& node = boards[DevNum].nodes[idNode];
    auto it = node.objects.find({(uint16_t)Index, subIndex});
    if (node.state == NODE_STOPPED || it == node.objects.end()) return sdo_failed(node, Index, subIndex, pErrClass, pErrNum);
    ARG(*DataLen >= (int)it->second.size());
    memcpy(Data, it->second.data(), it->second.size());
    *DataLen = (SHORT)it->second.size();
    OK();
}

// gives the node's pending emergency once
CNDEX_API SHORT CANGetEmergency_C8(SHORT UserSession, SHORT DevNum, uint8_t idNode, SHORT Timeout, uint8_t Sync, SHORT* NodeStatus, SHORT* AddInfo, SHORT* ProfNum, SHORT* NodeStateNG, SHORT* ActualErr, SHORT* EmcyLen, EMCY_TYPE* EmcyData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    NODE(DevNum, idNode);
    Node& node = boards[DevNum].nodes[idNode];
    *NodeStatus = *AddInfo = *ProfNum = 0;
    *NodeStateNG = node.state;
    *ActualErr = node.emergency ? 1 : 0;
    *EmcyLen = node.emergency ? 8 : 0;
    *EmcyData = EMCY_TYPE();
    if (node.emergency) *EmcyData = {EMCY_SDO_CODE, EMCY_SDO_REGISTER, node.spec, 0};
    node.emergency = false;
    OK();
}

// ****************************************
// monitoring: samples are taken lazily when read, a sample each sampling period (ms) of wall time
// ****************************************
struct MON_VAR_DESCR { int16_t VarClass, VarSubClass, DeviceID, Code, Address, Signal; double SamplingPeriod; };
struct MON_DEBUG_INFO {
    int16_t ChannelNum, OSWireTaskNum, LogicTaskNum, AsyncAxisTaskNum, SyncAxisTaskNum, OSWireVarNum, LogicVarNum, AxisVarNum, Reserved1, Reserved2;
    int32_t Reserved3, Reserved4; double Reserved5, Reserved6;
};
static_assert(sizeof(MON_VAR_DESCR) == 24 && sizeof(MON_DEBUG_INFO) == 48, "as in Cndex.vb");
enum { TRIGGER_OVER = 1, TRIGGER_UNDER = 2 };
const size_t MAX_SAMPLES = 100000;

struct Sample { double value; int64_t time; };
struct MonVar {
    bool axis = false;
    int code = 0, address = 0, selector = 0;
    double period = 1, next_due = 0;
    std::deque<Sample> samples, pre;
    int trigger = 0;
    double threshold = 0;
    int64_t window = 0;
};
struct Channel { bool sync = false, sampling = false; std::map<SHORT, MonVar> vars; SHORT next_var = 1; };
static std::map<INT, Channel> channels;
static INT next_channel = 1;

static double current(const MonVar& v) {
    double value = 0;
    if (!v.axis) var_value(v.code, 0, v.address, &value);
    else if (v.selector != 4) {
        int process = cfg::AXES[v.address].process;
        value = axis_pos[v.address] + (v.selector == 1 ? 0 : total_offset(process, v.address));
    }
    return value;
}

// takes the samples due by now, all with the value at this moment, keeping those the trigger lets through
static void take_due(const Channel& ch, MonVar& v) {
    double now = now_ms();
    if (!ch.sampling) return;
    if ((now - v.next_due) / v.period > MAX_SAMPLES) v.next_due = now - MAX_SAMPLES * v.period;
    for (double value = current(v); v.next_due <= now; v.next_due += v.period) {
        Sample s = {value, (int64_t)v.next_due};
        bool hit = v.trigger == TRIGGER_OVER ? value >= v.threshold : value <= v.threshold;
        if (v.trigger && !hit) {
            v.pre.push_back(s);
            if ((int64_t)v.pre.size() > v.window) v.pre.pop_front();
            continue;
        }
        if (v.trigger) v.samples.insert(v.samples.end(), v.pre.begin(), v.pre.end()), v.pre.clear(), v.trigger = 0;
        v.samples.push_back(s);
        if (v.samples.size() > MAX_SAMPLES) v.samples.pop_front();
    }
}

#define CHANNEL(id) ARG(channels.count(id)); Channel& ch = channels[id]
#define VARIABLE(id) ARG(ch.vars.count(id)); MonVar& var = ch.vars[id]

CNDEX_API SHORT MonOpenChannel_C(SHORT UserSession, INT bSynchronized, INT* pChannelID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    channels[next_channel].sync = bSynchronized != 0;
    *pChannelID = next_channel++;
    OK();
}

CNDEX_API SHORT MonCloseChannel_C(SHORT UserSession, INT ChannelID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(channels.erase(ChannelID));
    OK();
}

static SHORT add_variable(Channel& ch, const MonVar& v, SHORT* pVariableID, INT* pErrClass, INT* pErrNum) {
    ARG(v.period > 0);
    ch.vars[ch.next_var] = v;
    ch.vars[ch.next_var].next_due = now_ms() + v.period;
    *pVariableID = ch.next_var++;
    OK();
}

// a word or double variable of process 0 at Code, Address
CNDEX_API SHORT MonAddVariable_C(SHORT UserSession, INT ChannelID, MON_VAR_DESCR VarDescr, SHORT* pVariableID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    double value;
    ARG(var_value(VarDescr.Code, 0, VarDescr.Address, &value));
    MonVar v;
    v.code = VarDescr.Code;
    v.address = VarDescr.Address;
    v.period = VarDescr.SamplingPeriod;
    return add_variable(ch, v, pVariableID, pErrClass, pErrNum);
}

// an axis (id 1..NUM_AXES) position, VariableCode PROGPOS..ERRPOS as in GetAxesPosition_C
CNDEX_API SHORT MonAddAxisVariable_C(SHORT UserSession, INT ChannelID, SHORT AxisID, SHORT VariableCode, double SamplingTime, SHORT* pVariableID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    ARG(AxisID >= 1 && AxisID <= cfg::NUM_AXES && VariableCode >= 1 && VariableCode <= 4);
    MonVar v;
    v.axis = true;
    v.address = AxisID - 1;
    v.selector = VariableCode;
    v.period = SamplingTime;
    return add_variable(ch, v, pVariableID, pErrClass, pErrNum);
}

CNDEX_API SHORT MonDeleteVariable_C(SHORT UserSession, INT ChannelID, SHORT VariableID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    ARG(ch.vars.erase(VariableID));
    OK();
}

CNDEX_API SHORT MonStartSampling_C(SHORT UserSession, INT ChannelID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    ch.sampling = true;
    for (auto& kv : ch.vars) {
        kv.second.samples.clear();
        kv.second.next_due = now_ms() + kv.second.period;
    }
    OK();
}

CNDEX_API SHORT MonStopSampling_C(SHORT UserSession, INT ChannelID, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    for (auto& kv : ch.vars) take_due(ch, kv.second);
    ch.sampling = false;
    OK();
}

// keeps samples only from the first at or over (1) or at or under (2) Threshold, with PreTriggerWindow before it
CNDEX_API SHORT MonActivateTrigger_C(SHORT UserSession, INT ChannelID, SHORT VariableID, SHORT TriggerType, double Threshold, int64_t PreTriggerWindow, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    VARIABLE(VariableID);
    ARG((TriggerType == TRIGGER_OVER || TriggerType == TRIGGER_UNDER) && PreTriggerWindow >= 0);
    take_due(ch, var);
    var.trigger = TriggerType;
    var.threshold = Threshold;
    var.window = PreTriggerWindow;
    var.pre.clear();
    OK();
}

// hands over the samples taken, up to MaxSamples, and drops them
static int hand_over(MonVar& v, int count, double* data, int64_t* time, int stride) {
    for (int i = 0; i < count; i++) {
        data[i * stride] = v.samples.front().value;
        if (time) time[i] = v.samples.front().time;
        v.samples.pop_front();
    }
    return count;
}

CNDEX_API SHORT MonGetVariable_C(SHORT UserSession, INT ChannelID, SHORT VariableID, SHORT MaxSamples, SHORT* pNumSampleRead, double* pDataBuffer, int64_t* pTimeBuffer, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    VARIABLE(VariableID);
    ARG(MaxSamples >= 0);
    take_due(ch, var);
    *pNumSampleRead = (SHORT)hand_over(var, std::min<int>(MaxSamples, var.samples.size()), pDataBuffer, pTimeBuffer, 1);
    OK();
}

// sample by sample: pDataBuffer[sample * NumVar + variable], one time per sample
CNDEX_API SHORT MonGetSynchronizedData_C(SHORT UserSession, INT ChannelID, SHORT NumVar, const SHORT* VarID, SHORT MaxSamples, SHORT* pNumSampleRead, double* pDataBuffer, int64_t* pTimeBuffer, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    CHANNEL(ChannelID);
    ARG(ch.sync && NumVar >= 1 && MaxSamples >= 0);
    int count = MaxSamples;
    for (int j = 0; j < NumVar; j++) {
        ARG(ch.vars.count(VarID[j]));
        take_due(ch, ch.vars[VarID[j]]);
        count = std::min<int>(count, ch.vars[VarID[j]].samples.size());
    }
    for (int j = 0; j < NumVar; j++) hand_over(ch.vars[VarID[j]], count, pDataBuffer + j, j == 0 ? pTimeBuffer : nullptr, NumVar);
    *pNumSampleRead = (SHORT)count;
    OK();
}

CNDEX_API SHORT MonGetDebugInfo_C(SHORT UserSession, MON_DEBUG_INFO* pDbgInfo, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    MON_DEBUG_INFO d = {};
    d.ChannelNum = (int16_t)channels.size();
    for (const auto& c : channels)
        for (const auto& v : c.second.vars) (v.second.axis ? d.AxisVarNum : d.LogicVarNum)++;
    *pDbgInfo = d;
    OK();
}

struct MONCUSTOMEVENTINFO { int16_t ID, Type; uint8_t Name[41]; };
static_assert(sizeof(MONCUSTOMEVENTINFO) == 46, "MONCUSTOMEVENTINFO is 46 bytes");

CNDEX_API SHORT GetAvailableCustomEvents_C(SHORT UserSession, SHORT MaxEvents, SHORT* pNumEvents, MONCUSTOMEVENTINFO* pEventData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(MaxEvents >= 0);
    int count = std::min<int>(MaxEvents, cfg::NUM_EVENTS);
    for (int i = 0; i < count; i++) {
        pEventData[i].ID = cfg::EVENTS[i].id;
        pEventData[i].Type = cfg::EVENTS[i].type;
        put_text(pEventData[i].Name, 41, cfg::EVENTS[i].name);
    }
    *pNumEvents = (SHORT)count;
    OK();
}
