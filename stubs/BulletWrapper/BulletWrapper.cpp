// BulletWrapper.cpp
//
// A stand-in for the native BulletWrapper.dll, written for this project over Debian's Bullet
// (libbullet-dev): rigid bodies, constraints, raycast vehicles and soft bodies (mesh, cloth,
// rope) are simulated for real. It exports exactly the functions that src/Bullet.vb declares,
// with their argument order and the layouts Mono uses for them on x86-64 (SysV):
//   ByVal Vector3  -> struct V3  {float x, y, z}        by value (also returned by value)
//   ByVal Matrix   -> struct M44 {float M11..M44}       by value, row-major, D3D row vectors
//   Boolean        -> 4-byte int (Win32 BOOL), enums -> int, Single -> float, IntPtr -> pointer
//
// Conventions
// - One index space for every body (flat plane, simple shape, mesh shape, vehicle chassis, soft
//   body), in creation order from 0; Bullet_Destroy empties it and the next body is 0 again.
// - D3D matrices use row vectors: rows 1-3 are the images of the X/Y/Z axes (times scale) and
//   row 4 is the translation. Bullet's basis columns are those rows, so the 3x3 is transposed.
// - Every body keeps a "pre" matrix that maps its drawing space (a unit shape scaled by the size
//   given at creation, or the mesh's own vertex space) into the body's frame. GetMatrixScaled
//   returns pre * bodyTransform, so the meshes drawn with it sit exactly on the physical body.
//   Soft bodies live in world coordinates: their matrices are the identity.
// - The program steps the world from a worker thread while the UI thread reads and writes
//   bodies, so every export takes one recursive lock.

#include <btBulletDynamicsCommon.h>
#include <BulletSoftBody/btSoftBody.h>
#include <BulletSoftBody/btSoftBodyHelpers.h>
#include <BulletSoftBody/btSoftRigidDynamicsWorld.h>
#include <BulletSoftBody/btSoftBodyRigidBodyCollisionConfiguration.h>

#include <algorithm>
#include <cmath>
#include <cstdint>
#include <cstring>
#include <map>
#include <mutex>
#include <set>
#include <tuple>
#include <utility>
#include <vector>

#define BW_EXPORT extern "C" __attribute__((visibility("default")))

// ---------------------------------------------------------------------------------------------
// Marshalled types
// ---------------------------------------------------------------------------------------------
struct V3 {
    float x, y, z;
};
struct M44 {
    float m[4][4];  // m[row][col], M11 = m[0][0], M41..M43 = translation
};
typedef int32_t VBBOOL;  // VB Declare Boolean marshals as a 4-byte BOOL

namespace {

// Values of the enums in Bullet.vb
enum ObjType { OT_BOX = 0, OT_SPHERE = 8, OT_CAPSULE = 10, OT_CONE = 11, OT_CYLINDER = 13 };
enum ShapeType { CS_BOX = 0, CS_CONVEX_HULL = 50, CS_TRIANGLE_MESH = 99 };

// Broadphase group of soft bodies. Bullet's soft bodies fall through btStaticPlaneShape when
// they move fast (a pressurised ball does), so a flat plane meets rigid bodies as a plane and
// soft bodies as a thick static box whose top is the plane (not in the index space).
const int SOFT_GROUP = 64;

// ---------------------------------------------------------------------------------------------
// Small maths in D3D's row-vector convention
// ---------------------------------------------------------------------------------------------
inline btVector3 bt(const V3& v) { return btVector3(v.x, v.y, v.z); }
inline V3 v3(const btVector3& v) { return V3{(float)v.x(), (float)v.y(), (float)v.z()}; }

M44 identity() {
    M44 r;
    std::memset(&r, 0, sizeof r);
    r.m[0][0] = r.m[1][1] = r.m[2][2] = r.m[3][3] = 1.0f;
    return r;
}

M44 scaling(float x, float y, float z) {
    M44 r = identity();
    r.m[0][0] = x;
    r.m[1][1] = y;
    r.m[2][2] = z;
    return r;
}

M44 mul(const M44& a, const M44& b) {
    M44 r;
    for (int i = 0; i < 4; ++i)
        for (int j = 0; j < 4; ++j) {
            float s = 0;
            for (int k = 0; k < 4; ++k) s += a.m[i][k] * b.m[k][j];
            r.m[i][j] = s;
        }
    return r;
}

// Point (x, y, z, 1) times M
btVector3 xformPoint(const btVector3& p, const M44& m) {
    return btVector3(p.x() * m.m[0][0] + p.y() * m.m[1][0] + p.z() * m.m[2][0] + m.m[3][0],
                     p.x() * m.m[0][1] + p.y() * m.m[1][1] + p.z() * m.m[2][1] + m.m[3][1],
                     p.x() * m.m[0][2] + p.y() * m.m[1][2] + p.z() * m.m[2][2] + m.m[3][2]);
}

// Direction (x, y, z, 0) times M
btVector3 xformVector(const btVector3& p, const M44& m) {
    return btVector3(p.x() * m.m[0][0] + p.y() * m.m[1][0] + p.z() * m.m[2][0],
                     p.x() * m.m[0][1] + p.y() * m.m[1][1] + p.z() * m.m[2][1],
                     p.x() * m.m[0][2] + p.y() * m.m[1][2] + p.z() * m.m[2][2]);
}

btVector3 row(const M44& m, int r) { return btVector3(m.m[r][0], m.m[r][1], m.m[r][2]); }

bool finite(const btVector3& v) {
    return std::isfinite(v.x()) && std::isfinite(v.y()) && std::isfinite(v.z());
}

// Bullet transform -> D3D matrix: basis column c becomes row c, origin becomes row 4.
M44 toD3D(const btTransform& t) {
    M44 r = identity();
    const btMatrix3x3& b = t.getBasis();
    for (int rr = 0; rr < 3; ++rr)
        for (int c = 0; c < 3; ++c) r.m[rr][c] = (float)b[c][rr];
    r.m[3][0] = (float)t.getOrigin().x();
    r.m[3][1] = (float)t.getOrigin().y();
    r.m[3][2] = (float)t.getOrigin().z();
    return r;
}

btVector3 btPlaneSpace1Helper(const btVector3& n) {
    btVector3 p, q;
    btPlaneSpace1(n, p, q);
    return p;
}

// The rotation part of a D3D matrix that may carry scale: Gram-Schmidt on the X and Y rows,
// Z = X cross Y (a proper rotation; a mirror stays in the caller's "pre" matrix).
btMatrix3x3 rotationOf(const M44& m) {
    btVector3 x = row(m, 0), y = row(m, 1), z = row(m, 2);
    if (x.length2() < 1e-20) x = y.cross(z);
    if (x.length2() < 1e-20) return btMatrix3x3::getIdentity();
    x.normalize();
    y -= x * x.dot(y);
    if (y.length2() < 1e-20) {
        y = z.cross(x);
        if (y.length2() < 1e-20) y = btPlaneSpace1Helper(x);
    }
    y.normalize();
    btVector3 zz = x.cross(y);
    btMatrix3x3 b;
    // columns = images of the axes
    b.setValue(x.x(), y.x(), zz.x(),
               x.y(), y.y(), zz.y(),
               x.z(), y.z(), zz.z());
    return b;
}

// D3D matrix -> rigid Bullet transform (scale dropped)
btTransform fromD3D(const M44& m) {
    btTransform t;
    t.setBasis(rotationOf(m));
    t.setOrigin(row(m, 3));
    return t;
}

// ---------------------------------------------------------------------------------------------
// The world and its index space
// ---------------------------------------------------------------------------------------------
enum Kind { K_RIGID, K_VEHICLE, K_SOFT };

struct Entry {
    Kind kind = K_RIGID;
    btRigidBody* body = nullptr;        // rigid bodies and vehicle chassis
    btSoftBody* soft = nullptr;         // soft bodies
    btRaycastVehicle* vehicle = nullptr;
    btVehicleRaycaster* raycaster = nullptr;
    btRigidBody* softGround = nullptr;  // a flat plane's stand-in for soft bodies (see below)
    M44 pre = identity();               // drawing space -> body space
    float mass = 0;                     // mass given at creation (kept across SetKinematic)
    std::vector<std::vector<int>> welds;  // soft mesh nodes that are one vertex position
    // SetAdditionalDamping
    bool addDamping = false;
    float addAngThrSqr = 0, addAngFactor = 1, addLinThrSqr = 0, addLinFactor = 1;
};

struct World {
    btSoftBodyRigidBodyCollisionConfiguration* config = nullptr;
    btCollisionDispatcher* dispatcher = nullptr;
    btBroadphaseInterface* broadphase = nullptr;
    btSequentialImpulseConstraintSolver* solver = nullptr;
    btSoftRigidDynamicsWorld* world = nullptr;
    btVector3 boundsMin{-1000, -1000, -1000};
    btVector3 boundsMax{1000, 1000, 1000};

    std::vector<Entry> entries;
    std::vector<btTypedConstraint*> constraints;
    std::vector<btCollisionShape*> shapes;
    std::vector<btTriangleMesh*> meshes;
};

World* g = nullptr;
std::recursive_mutex g_lock;
typedef std::lock_guard<std::recursive_mutex> Guard;

void tickCallback(btDynamicsWorld* world, btScalar timeStep);

void createWorld() {
    g = new World();
    g->config = new btSoftBodyRigidBodyCollisionConfiguration();
    g->dispatcher = new btCollisionDispatcher(g->config);
    g->broadphase = new btDbvtBroadphase();
    g->solver = new btSequentialImpulseConstraintSolver();
    g->world = new btSoftRigidDynamicsWorld(g->dispatcher, g->broadphase, g->solver, g->config);
    btSoftBodyWorldInfo& wi = g->world->getWorldInfo();
    wi.m_broadphase = g->broadphase;
    wi.m_dispatcher = g->dispatcher;
    wi.m_sparsesdf.Initialize();
    // A node cannot gain more than this many units of motion per step from forces alone, so a
    // strong drag force or a stiff spring cannot make a soft body explode.
    wi.m_maxDisplacement = 2.0f;
    g->world->setInternalTickCallback(tickCallback, nullptr, false);
    g->world->getSolverInfo().m_numIterations = 10;
    g->world->setGravity(btVector3(0, -9.8f, 0));
    wi.m_gravity = btVector3(0, -9.8f, 0);
}

World* world() {
    if (!g) createWorld();
    return g;
}

Entry* entry(int index) {
    if (!g || index < 0 || index >= (int)g->entries.size()) return nullptr;
    return &g->entries[index];
}

btRigidBody* rigid(int index) {
    Entry* e = entry(index);
    return e ? e->body : nullptr;
}

btSoftBody* soft(int index) {
    Entry* e = entry(index);
    return e ? e->soft : nullptr;
}

btCollisionObject* object(int index) {
    Entry* e = entry(index);
    if (!e) return nullptr;
    if (e->body) return e->body;
    return e->soft;
}

btRaycastVehicle* vehicle(int index) {
    Entry* e = entry(index);
    return e ? e->vehicle : nullptr;
}

void wake(btCollisionObject* o) {
    if (!o) return;
    int s = o->getActivationState();
    if (s == DISABLE_DEACTIVATION || s == DISABLE_SIMULATION) return;
    o->setActivationState(ACTIVE_TAG);
    o->setDeactivationTime(0);
}

int addRigidBody(btCollisionShape* shape, float mass, const btTransform& start, const M44& pre,
                 bool activated, Kind kind = K_RIGID) {
    World* w = world();
    w->shapes.push_back(shape);
    if (!(mass > 0) || !std::isfinite(mass)) mass = 0;
    btVector3 inertia(0, 0, 0);
    if (mass > 0) shape->calculateLocalInertia(mass, inertia);
    btRigidBody::btRigidBodyConstructionInfo ci(mass, nullptr, shape, inertia);
    ci.m_startWorldTransform = start;
    btRigidBody* body = new btRigidBody(ci);
    if (mass > 0) {
        // Continuous collision for fast or thin bodies (a leg of a model falling from 10 m, a
        // shot sphere) so they cannot pass through a thin triangle mesh in one step.
        btTransform id;
        id.setIdentity();
        btVector3 mn, mx;
        shape->getAabb(id, mn, mx);
        btVector3 half = (mx - mn) * 0.5f;
        btScalar r = std::min(half.x(), std::min(half.y(), half.z()));
        if (r > 0 && std::isfinite(r)) {
            body->setCcdMotionThreshold(r);
            body->setCcdSweptSphereRadius(0.9f * r);
        }
    }
    int index = (int)w->entries.size();
    body->setUserIndex(index);
    w->world->addRigidBody(body);
    if (!activated && mass > 0) body->forceActivationState(ISLAND_SLEEPING);
    Entry e;
    e.kind = kind;
    e.body = body;
    e.pre = pre;
    e.mass = mass;
    w->entries.push_back(e);
    return index;
}

int addSoftBody(btSoftBody* sb) {
    World* w = world();
    int index = (int)w->entries.size();
    sb->setUserIndex(index);
    w->world->addSoftBody(sb, SOFT_GROUP, btBroadphaseProxy::AllFilter);
    Entry e;
    e.kind = K_SOFT;
    e.soft = sb;
    e.mass = (float)sb->getTotalMass();
    w->entries.push_back(e);
    return index;
}

void destroyAll() {
    if (!g) return;
    btSoftRigidDynamicsWorld* dw = g->world;
    for (btTypedConstraint* c : g->constraints) {
        dw->removeConstraint(c);
        delete c;
    }
    g->constraints.clear();
    for (Entry& e : g->entries) {
        if (e.vehicle) {
            dw->removeVehicle(e.vehicle);
            delete e.vehicle;
            delete e.raycaster;
        }
    }
    for (Entry& e : g->entries) {
        if (e.soft) {
            dw->removeSoftBody(e.soft);
            delete e.soft;
        }
    }
    for (Entry& e : g->entries) {
        if (e.body) {
            dw->removeRigidBody(e.body);
            delete e.body;
        }
        if (e.softGround) {
            dw->removeRigidBody(e.softGround);
            delete e.softGround;
        }
    }
    g->entries.clear();
    for (btCollisionShape* s : g->shapes) delete s;
    g->shapes.clear();
    for (btTriangleMesh* m : g->meshes) delete m;
    g->meshes.clear();
    // The soft-body distance cache is keyed by shape; the shapes are gone.
    dw->getWorldInfo().m_sparsesdf.Reset();
    g->broadphase->resetPool(g->dispatcher);
    g->solver->reset();
}

// Nodes of one welded group move as one: position, previous position and velocity are set to
// the group's mass-weighted mean (fixed nodes win).
void snapWelds(Entry& e) {
    if (!e.soft || e.welds.empty()) return;
    btAlignedObjectArray<btSoftBody::Node>& nodes = e.soft->m_nodes;
    for (const std::vector<int>& grp : e.welds) {
        btVector3 x(0, 0, 0), q(0, 0, 0), v(0, 0, 0);
        btScalar w = 0;
        int fixed = -1;
        for (int i : grp) {
            if (i >= nodes.size()) continue;
            const btSoftBody::Node& n = nodes[i];
            if (n.m_im <= 0) {
                fixed = i;
                break;
            }
            btScalar m = 1 / n.m_im;
            x += n.m_x * m;
            q += n.m_q * m;
            v += n.m_v * m;
            w += m;
        }
        if (fixed >= 0) {
            x = nodes[fixed].m_x;
            q = nodes[fixed].m_q;
            v = nodes[fixed].m_v;
        } else if (w > 0) {
            x /= w;
            q /= w;
            v /= w;
        } else {
            continue;
        }
        for (int i : grp) {
            if (i >= nodes.size()) continue;
            nodes[i].m_x = x;
            nodes[i].m_q = q;
            nodes[i].m_v = v;
        }
    }
}

// Post-tick: SetAdditionalDamping (slow bodies are slowed further, so stacks settle), and
// bodies that leave the world's bounds are frozen where they are.
void tickCallback(btDynamicsWorld*, btScalar) {
    if (!g) return;
    for (Entry& e : g->entries) {
        snapWelds(e);
        btRigidBody* b = e.body;
        if (!b || b->isStaticOrKinematicObject() || !b->isActive()) continue;
        if (e.addDamping) {
            btVector3 lv = b->getLinearVelocity(), av = b->getAngularVelocity();
            if (av.length2() < e.addAngThrSqr && lv.length2() < e.addLinThrSqr) {
                b->setLinearVelocity(lv * e.addLinFactor);
                b->setAngularVelocity(av * e.addAngFactor);
            }
        }
        const btVector3& p = b->getWorldTransform().getOrigin();
        if (!finite(p) || p.x() < g->boundsMin.x() || p.y() < g->boundsMin.y() ||
            p.z() < g->boundsMin.z() || p.x() > g->boundsMax.x() || p.y() > g->boundsMax.y() ||
            p.z() > g->boundsMax.z()) {
            if (e.vehicle) continue;  // a vehicle keeps DISABLE_DEACTIVATION; let it fall
            b->setLinearVelocity(btVector3(0, 0, 0));
            b->setAngularVelocity(btVector3(0, 0, 0));
            b->forceActivationState(DISABLE_SIMULATION);
        }
    }
}

// ---------------------------------------------------------------------------------------------
// Reading the program's vertex and index buffers
// ---------------------------------------------------------------------------------------------
struct MeshData {
    std::vector<btVector3> vertices;  // mesh (vertex buffer) space
    std::vector<int> triangles;       // 3 per face, all < vertices.size()
};

MeshData readMesh(const void* pVertices, const void* pIndices, int numVertices, int stride,
                  int numFaces, bool is16) {
    MeshData d;
    if (!pVertices || numVertices <= 0) return d;
    if (stride < 12) stride = 12;
    const unsigned char* vb = static_cast<const unsigned char*>(pVertices);
    d.vertices.reserve(numVertices);
    for (int i = 0; i < numVertices; ++i) {
        float p[3];
        std::memcpy(p, vb + (size_t)i * stride, sizeof p);
        d.vertices.push_back(btVector3(p[0], p[1], p[2]));
    }
    if (!pIndices || numFaces <= 0) return d;
    d.triangles.reserve((size_t)numFaces * 3);
    for (int f = 0; f < numFaces; ++f) {
        int t[3];
        for (int k = 0; k < 3; ++k) {
            size_t i = (size_t)f * 3 + k;
            if (is16) {
                uint16_t v;
                std::memcpy(&v, static_cast<const unsigned char*>(pIndices) + i * 2, 2);
                t[k] = v;
            } else {
                uint32_t v;
                std::memcpy(&v, static_cast<const unsigned char*>(pIndices) + i * 4, 4);
                t[k] = (int)v;
            }
        }
        if (t[0] < 0 || t[1] < 0 || t[2] < 0 || t[0] >= numVertices || t[1] >= numVertices ||
            t[2] >= numVertices)
            continue;
        d.triangles.push_back(t[0]);
        d.triangles.push_back(t[1]);
        d.triangles.push_back(t[2]);
    }
    return d;
}

float clampMarginForBox(float margin, const btVector3& half) {
    float smallest = (float)std::min(half.x(), std::min(half.y(), half.z()));
    if (!(margin >= 0) || !std::isfinite(margin)) margin = 0.04f;
    return std::min(margin, 0.5f * smallest);
}

btVector3 safeSize(const V3& s) {
    auto f = [](float v) {
        v = std::fabs(v);
        if (!std::isfinite(v) || v < 1e-4f) v = 1e-4f;
        return v;
    };
    return btVector3(f(s.x), f(s.y), f(s.z));
}

btConvexHullShape* hullOf(const std::vector<btVector3>& points, float margin) {
    btConvexHullShape* hull = new btConvexHullShape();
    for (const btVector3& p : points) hull->addPoint(p, false);
    hull->recalcLocalAabb();
    if (points.size() > 4) hull->optimizeConvexHull();
    if (margin >= 0 && std::isfinite(margin)) hull->setMargin(margin);
    return hull;
}

// Soft body configuration shared by meshes, cloths and ropes. softVsSoft adds vertex-face
// collisions between soft bodies; only for cloth patches, because Bullet 3.24 builds a face
// tree for them (initializeFaceTree) that never finishes on some closed meshes.
void softDefaults(btSoftBody* sb, float margin, int bendingDistance, bool softVsSoft) {
    if (bendingDistance >= 2) sb->generateBendingConstraints(bendingDistance);
    sb->m_cfg.piterations = 2;
    if (softVsSoft) sb->m_cfg.collisions |= btSoftBody::fCollision::VF_SS;
    if (margin > 0 && std::isfinite(margin)) sb->getCollisionShape()->setMargin(margin);
    sb->randomizeConstraints();
    sb->m_bUpdateRtCst = true;
}

int lastNode(btSoftBody* sb, int node) {
    if (node < 0) node = sb->m_nodes.size() - 1;
    if (node < 0 || node >= sb->m_nodes.size()) return -1;
    return node;
}

struct ImplicitSphere : btSoftBody::ImplicitFn {
    btVector3 center;
    btScalar sqradius;
    ImplicitSphere(const btVector3& c, btScalar r) : center(c), sqradius(r * r) {}
    btScalar Eval(const btVector3& x) override { return (x - center).length2() - sqradius; }
};

// Wheel rays see rigid bodies that respond to contacts, never the vehicle's own chassis nor
// soft bodies.
struct VehicleRaycaster : btVehicleRaycaster {
    btDynamicsWorld* dw;
    const btCollisionObject* self;
    VehicleRaycaster(btDynamicsWorld* w, const btCollisionObject* chassis) : dw(w), self(chassis) {}

    struct Callback : btCollisionWorld::ClosestRayResultCallback {
        const btCollisionObject* self;
        Callback(const btVector3& from, const btVector3& to, const btCollisionObject* s)
            : ClosestRayResultCallback(from, to), self(s) {}
        bool needsCollision(btBroadphaseProxy* proxy) const override {
            if (!ClosestRayResultCallback::needsCollision(proxy)) return false;
            const btCollisionObject* o = static_cast<const btCollisionObject*>(proxy->m_clientObject);
            if (o == self) return false;
            const btRigidBody* b = btRigidBody::upcast(o);
            return b && b->hasContactResponse();
        }
    };

    void* castRay(const btVector3& from, const btVector3& to,
                  btVehicleRaycasterResult& result) override {
        Callback cb(from, to, self);
        dw->rayTest(from, to, cb);
        if (!cb.hasHit()) return nullptr;
        const btRigidBody* body = btRigidBody::upcast(cb.m_collisionObject);
        if (!body || !body->hasContactResponse()) return nullptr;
        result.m_hitPointInWorld = cb.m_hitPointWorld;
        result.m_hitNormalInWorld = cb.m_hitNormalWorld;
        result.m_hitNormalInWorld.normalize();
        result.m_distFraction = cb.m_closestHitFraction;
        return (void*)body;
    }
};

void addConstraint(btTypedConstraint* c, bool disableCollisions) {
    g->world->addConstraint(c, disableCollisions);
    g->constraints.push_back(c);
    wake(&c->getRigidBodyA());
    wake(&c->getRigidBodyB());
}

}  // namespace

// =============================================================================================
//                                   GENERAL
// =============================================================================================
BW_EXPORT void Bullet_Init(V3 worldMin, V3 worldMax, V3 gravity) {
    Guard lock(g_lock);
    World* w = world();
    destroyAll();
    btVector3 a = bt(worldMin), b = bt(worldMax);
    w->boundsMin = btVector3(std::min(a.x(), b.x()), std::min(a.y(), b.y()), std::min(a.z(), b.z()));
    w->boundsMax = btVector3(std::max(a.x(), b.x()), std::max(a.y(), b.y()), std::max(a.z(), b.z()));
    w->world->setGravity(bt(gravity));
    w->world->getWorldInfo().m_gravity = bt(gravity);
}

BW_EXPORT void Bullet_Destroy() {
    Guard lock(g_lock);
    destroyAll();
}

BW_EXPORT void Bullet_Step(float elapsedTime, int maxSubSteps, float fixedTimestep) {
    Guard lock(g_lock);
    if (!g || !(elapsedTime > 0) || !std::isfinite(elapsedTime)) return;
    if (!(fixedTimestep > 0) || !std::isfinite(fixedTimestep)) fixedTimestep = 1.0f / 60.0f;
    if (maxSubSteps < 1) maxSubSteps = 1;
    g->world->stepSimulation(elapsedTime, maxSubSteps, fixedTimestep);
    for (Entry& e : g->entries) snapWelds(e);
    g->world->getWorldInfo().m_sparsesdf.GarbageCollect();
}

BW_EXPORT int Bullet_GetNumObjects() {
    Guard lock(g_lock);
    return g ? (int)g->entries.size() : 0;
}

// =============================================================================================
//                                   RIGID BODIES
// =============================================================================================
BW_EXPORT int Bullet_CreateFlatPlane(float PlaneHeight) {
    Guard lock(g_lock);
    World* w = world();
    btCollisionShape* shape = new btStaticPlaneShape(btVector3(0, 1, 0), PlaneHeight);
    btTransform t;
    t.setIdentity();
    int index = addRigidBody(shape, 0, t, identity(), true);
    Entry& e = w->entries[index];
    const int allButStatic = btBroadphaseProxy::AllFilter ^ btBroadphaseProxy::StaticFilter;
    w->world->removeRigidBody(e.body);
    w->world->addRigidBody(e.body, btBroadphaseProxy::StaticFilter, allButStatic ^ SOFT_GROUP);
    // The soft bodies' side of the plane
    btScalar half = 10;
    for (int k = 0; k < 3; k += 2)
        half = std::max(half, 10 + std::max(std::fabs(w->boundsMin[k]), std::fabs(w->boundsMax[k])));
    btBoxShape* slab = new btBoxShape(btVector3(half, 50, half));
    w->shapes.push_back(slab);
    btRigidBody::btRigidBodyConstructionInfo ci(0, nullptr, slab);
    ci.m_startWorldTransform.setIdentity();
    ci.m_startWorldTransform.setOrigin(btVector3(0, PlaneHeight - 50, 0));
    e.softGround = new btRigidBody(ci);
    e.softGround->setUserIndex(index);
    w->world->addRigidBody(e.softGround, btBroadphaseProxy::StaticFilter, SOFT_GROUP);
    return index;
}

BW_EXPORT int Bullet_CreateSimpleObject(V3 OffsetPosition, V3 ShapeSize, int ShapeType, float Mass,
                                        float Margin, VBBOOL Activated) {
    Guard lock(g_lock);
    btVector3 size = safeSize(ShapeSize);
    btVector3 half = size * 0.5f;
    btCollisionShape* shape;
    switch (ShapeType) {
        case OT_SPHERE:
            shape = new btSphereShape(half.x());
            break;
        case OT_CAPSULE:
            shape = new btCapsuleShape(half.x(), std::max<btScalar>(size.y() - size.x(), 0));
            break;
        case OT_CONE: {
            btConeShape* cone = new btConeShape(half.x(), size.y());
            if (Margin >= 0 && std::isfinite(Margin))
                cone->setMargin(std::min<btScalar>(Margin, 0.25f * std::min(half.x(), half.y())));
            shape = cone;
            break;
        }
        case OT_CYLINDER: {
            btCylinderShape* cyl = new btCylinderShape(half);
            cyl->setMargin(clampMarginForBox(Margin, half));
            shape = cyl;
            break;
        }
        case OT_BOX:
        default: {
            btBoxShape* box = new btBoxShape(half);
            box->setMargin(clampMarginForBox(Margin, half));
            shape = box;
            break;
        }
    }
    btTransform t;
    t.setIdentity();
    t.setOrigin(bt(OffsetPosition));
    return addRigidBody(shape, Mass, t, scaling(size.x(), size.y(), size.z()), Activated != 0);
}

BW_EXPORT int Bullet_CreateObject(void* pVertices, void* pIndices, int numVertices,
                                  int NumberBytesPerVertex, int numFacs, VBBOOL Is16BitIndices,
                                  M44 WorldMatrix, int CollisionShapeType, float Mass, float Margin,
                                  VBBOOL Activated) {
    Guard lock(g_lock);
    MeshData d = readMesh(pVertices, pIndices, numVertices, NumberBytesPerVertex, numFacs,
                          Is16BitIndices != 0);
    const M44& W = WorldMatrix;
    btTransform b0;
    b0.setBasis(rotationOf(W));
    if (!(Mass > 0) || !std::isfinite(Mass)) Mass = 0;

    if (d.vertices.empty()) {
        // Nothing to read: a unit box where the matrix puts the mesh's origin.
        b0.setOrigin(row(W, 3));
        M44 pre = mul(W, toD3D(b0.inverse()));
        btBoxShape* box = new btBoxShape(btVector3(0.5f, 0.5f, 0.5f));
        return addRigidBody(box, Mass, b0, pre, Activated != 0);
    }

    int type = CollisionShapeType;
    if (type == CS_TRIANGLE_MESH && (Mass > 0 || d.triangles.empty())) type = CS_CONVEX_HULL;

    if (type == CS_BOX) {
        // A box around the mesh's own bounding box, turned and scaled with the matrix.
        btVector3 mn = d.vertices[0], mx = d.vertices[0];
        for (const btVector3& v : d.vertices) {
            mn.setMin(v);
            mx.setMax(v);
        }
        btVector3 centre = (mn + mx) * 0.5f;
        btVector3 half = (mx - mn) * 0.5f;
        half = btVector3(half.x() * row(W, 0).length(), half.y() * row(W, 1).length(),
                         half.z() * row(W, 2).length());
        for (int k = 0; k < 3; ++k)
            if (!(half[k] > 1e-4f)) half[k] = 1e-4f;
        b0.setOrigin(xformPoint(centre, W));
        M44 pre = mul(W, toD3D(b0.inverse()));
        btBoxShape* box = new btBoxShape(half);
        box->setMargin(clampMarginForBox(Margin, half));
        return addRigidBody(box, Mass, b0, pre, Activated != 0);
    }

    if (type == CS_CONVEX_HULL) {
        // The body's origin is the centroid of the vertices, so it turns about its middle.
        btVector3 c(0, 0, 0);
        for (const btVector3& v : d.vertices) c += xformPoint(v, W);
        c /= (btScalar)d.vertices.size();
        b0.setOrigin(c);
        M44 pre = mul(W, toD3D(b0.inverse()));
        std::vector<btVector3> pts;
        pts.reserve(d.vertices.size());
        for (const btVector3& v : d.vertices) pts.push_back(xformPoint(v, pre));
        return addRigidBody(hullOf(pts, Margin), Mass, b0, pre, Activated != 0);
    }

    // Static triangle mesh: the matrix (scale included) is baked into the vertices.
    b0.setOrigin(row(W, 3));
    M44 pre = mul(W, toD3D(b0.inverse()));
    btTriangleMesh* tm = new btTriangleMesh(true, false);
    for (size_t i = 0; i + 2 < d.triangles.size(); i += 3) {
        tm->addTriangle(xformPoint(d.vertices[d.triangles[i]], pre),
                        xformPoint(d.vertices[d.triangles[i + 1]], pre),
                        xformPoint(d.vertices[d.triangles[i + 2]], pre), false);
    }
    world()->meshes.push_back(tm);
    btBvhTriangleMeshShape* shape = new btBvhTriangleMeshShape(tm, true, true);
    if (Margin >= 0 && std::isfinite(Margin)) shape->setMargin(Margin);
    return addRigidBody(shape, 0, b0, pre, Activated != 0);
}

BW_EXPORT void Bullet_Object_ApplyCentralImpulse(int ObjIndex, V3 Impulse) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) {
        if (b->getInvMass() == 0) return;
        wake(b);
        b->applyCentralImpulse(bt(Impulse));
    } else if (btSoftBody* s = soft(ObjIndex)) {
        btScalar m = s->getTotalMass();
        if (m > 0) {
            wake(s);
            s->addVelocity(bt(Impulse) / m);
        }
    }
}

BW_EXPORT void Bullet_Object_ApplyDamping(int ObjIndex, float Damping) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) b->applyDamping(Damping);
}

BW_EXPORT void Bullet_Object_ApplyTorqueImpulse(int ObjIndex, V3 Torque) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) {
        if (b->getInvMass() == 0) return;
        wake(b);
        b->applyTorqueImpulse(bt(Torque));
    }
}

BW_EXPORT void Bullet_Object_Translate(int ObjIndex, V3 Translation) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) {
        b->translate(bt(Translation));
        b->setInterpolationWorldTransform(b->getWorldTransform());
        wake(b);
    } else if (btSoftBody* s = soft(ObjIndex)) {
        s->translate(bt(Translation));
        wake(s);
    }
}

BW_EXPORT void Bullet_Object_SetAdditionalDamping(int ObjIndex, float AngularDampingThresholdSqr,
                                                  float AngularDampingFactor,
                                                  float LinearDampingThresholdSqr,
                                                  float LinearDampingFactor) {
    Guard lock(g_lock);
    Entry* e = entry(ObjIndex);
    if (!e || !e->body) return;
    e->addDamping = true;
    e->addAngThrSqr = AngularDampingThresholdSqr;
    e->addAngFactor = std::min(std::max(AngularDampingFactor, 0.0f), 1.0f);
    e->addLinThrSqr = LinearDampingThresholdSqr;
    e->addLinFactor = std::min(std::max(LinearDampingFactor, 0.0f), 1.0f);
}

BW_EXPORT void Bullet_Object_SetActivationState(int ObjIndex, int state) {
    Guard lock(g_lock);
    btCollisionObject* o = object(ObjIndex);
    if (!o) return;
    if (state < ACTIVE_TAG || state > DISABLE_SIMULATION) return;
    if (state == DISABLE_DEACTIVATION || state == DISABLE_SIMULATION) {
        o->forceActivationState(state);
        return;
    }
    // Like Bullet's setActivationState: a body that must never sleep stays awake.
    o->setActivationState(state);
    if (state == ACTIVE_TAG) o->setDeactivationTime(0);
}

BW_EXPORT void Bullet_Object_SetDamping(int ObjIndex, float LinearDamping, float AngularDamping) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) b->setDamping(LinearDamping, AngularDamping);
}

BW_EXPORT void Bullet_Object_SetFriction(int ObjIndex, float Friction) {
    Guard lock(g_lock);
    if (btCollisionObject* o = object(ObjIndex)) o->setFriction(Friction);
    if (Entry* e = entry(ObjIndex))
        if (e->softGround) e->softGround->setFriction(Friction);
    if (btSoftBody* s = soft(ObjIndex)) s->m_cfg.kDF = std::min(std::max(Friction, 0.0f), 1.0f);
}

BW_EXPORT void Bullet_Object_SetKinematic(int ObjIndex, VBBOOL kinematic) {
    Guard lock(g_lock);
    Entry* e = entry(ObjIndex);
    if (!e || !e->body || e->vehicle) return;
    btRigidBody* b = e->body;
    bool isKinematic = (b->getCollisionFlags() & btCollisionObject::CF_KINEMATIC_OBJECT) != 0;
    if ((kinematic != 0) == isKinematic) return;
    g->world->removeRigidBody(b);
    if (kinematic) {
        b->setMassProps(0, btVector3(0, 0, 0));
        b->setCollisionFlags((b->getCollisionFlags() | btCollisionObject::CF_KINEMATIC_OBJECT) &
                             ~btCollisionObject::CF_STATIC_OBJECT);
        b->setLinearVelocity(btVector3(0, 0, 0));
        b->setAngularVelocity(btVector3(0, 0, 0));
        b->updateInertiaTensor();
        g->world->addRigidBody(b);
        b->forceActivationState(DISABLE_DEACTIVATION);
    } else {
        b->setCollisionFlags(b->getCollisionFlags() & ~btCollisionObject::CF_KINEMATIC_OBJECT);
        btVector3 inertia(0, 0, 0);
        if (e->mass > 0) b->getCollisionShape()->calculateLocalInertia(e->mass, inertia);
        b->setMassProps(e->mass, inertia);
        b->updateInertiaTensor();
        g->world->addRigidBody(b);
        b->forceActivationState(ACTIVE_TAG);
        b->setDeactivationTime(0);
    }
}

BW_EXPORT void Bullet_Object_SetMatrix(int ObjIndex, M44 m) {
    Guard lock(g_lock);
    btRigidBody* b = rigid(ObjIndex);
    if (!b) return;
    btTransform t = fromD3D(m);
    if (!finite(t.getOrigin())) return;
    b->setWorldTransform(t);
    b->setInterpolationWorldTransform(t);
    wake(b);
}

BW_EXPORT void Bullet_Object_SetRestitution(int ObjIndex, float Restitution) {
    Guard lock(g_lock);
    if (btCollisionObject* o = object(ObjIndex)) o->setRestitution(Restitution);
    if (Entry* e = entry(ObjIndex))
        if (e->softGround) e->softGround->setRestitution(Restitution);
}

BW_EXPORT void Bullet_Object_SetSleepingThresholds(int ObjIndex, float LinearThreshold,
                                                   float AngularThreshold) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) b->setSleepingThresholds(LinearThreshold, AngularThreshold);
}

BW_EXPORT int Bullet_Object_GetActivationState(int ObjIndex) {
    Guard lock(g_lock);
    btCollisionObject* o = object(ObjIndex);
    return o ? o->getActivationState() : 0;
}

BW_EXPORT float Bullet_Object_GetAngularDamping(int ObjIndex) {
    Guard lock(g_lock);
    btRigidBody* b = rigid(ObjIndex);
    return b ? (float)b->getAngularDamping() : 0.0f;
}

BW_EXPORT float Bullet_Object_GetFriction(int ObjIndex) {
    Guard lock(g_lock);
    btCollisionObject* o = object(ObjIndex);
    return o ? (float)o->getFriction() : 0.0f;
}

BW_EXPORT float Bullet_Object_GetLinearDamping(int ObjIndex) {
    Guard lock(g_lock);
    btRigidBody* b = rigid(ObjIndex);
    return b ? (float)b->getLinearDamping() : 0.0f;
}

BW_EXPORT V3 Bullet_Object_GetLinearVelocity(int ObjIndex) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) return v3(b->getLinearVelocity());
    if (btSoftBody* s = soft(ObjIndex))
        if (s->m_nodes.size() > 0) return v3(s->getLinearVelocity());
    return V3{0, 0, 0};
}

// The total mass: 0 for static bodies, the chassis for a vehicle, the sum of the nodes for a
// soft body.
BW_EXPORT float Bullet_Object_GetMass(int ObjIndex) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) return b->getInvMass() > 0 ? (float)(1.0 / b->getInvMass()) : 0.0f;
    if (btSoftBody* s = soft(ObjIndex)) return (float)s->getTotalMass();
    return 0.0f;
}

BW_EXPORT M44 Bullet_Object_GetMatrix(int ObjIndex) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) return toD3D(b->getWorldTransform());
    return identity();
}

BW_EXPORT M44 Bullet_Object_GetMatrixScaled(int ObjIndex) {
    Guard lock(g_lock);
    Entry* e = entry(ObjIndex);
    if (e && e->body) return mul(e->pre, toD3D(e->body->getWorldTransform()));
    return identity();
}

BW_EXPORT float Bullet_Object_GetRestitution(int ObjIndex) {
    Guard lock(g_lock);
    btCollisionObject* o = object(ObjIndex);
    return o ? (float)o->getRestitution() : 0.0f;
}

BW_EXPORT V3 Bullet_Object_GetPosition(int ObjIndex) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) return v3(b->getWorldTransform().getOrigin());
    if (btSoftBody* s = soft(ObjIndex))
        if (s->m_nodes.size() > 0 && s->getTotalMass() > 0) return v3(s->getCenterOfMass());
    return V3{0, 0, 0};
}

// =============================================================================================
//                                   SHOOT
// =============================================================================================
BW_EXPORT void Bullet_Object_Shoot(int ObjIndex, V3 Origin, V3 Destination, float ShootSpeed) {
    Guard lock(g_lock);
    btRigidBody* b = rigid(ObjIndex);
    if (!b) return;
    btVector3 from = bt(Origin), dir = bt(Destination) - from;
    if (!finite(from)) return;
    if (!finite(dir) || dir.length2() < 1e-12) dir = btVector3(0, 0, 1);
    dir.normalize();
    btTransform t = b->getWorldTransform();
    t.setOrigin(from);
    b->setWorldTransform(t);
    b->setInterpolationWorldTransform(t);
    b->clearForces();
    if (b->getInvMass() > 0) {
        b->setLinearVelocity(dir * ShootSpeed);
        b->setAngularVelocity(btVector3(0, 0, 0));
        b->setInterpolationLinearVelocity(dir * ShootSpeed);
        b->setInterpolationAngularVelocity(btVector3(0, 0, 0));
    }
    if (b->getActivationState() != DISABLE_DEACTIVATION) b->forceActivationState(ACTIVE_TAG);
    b->setDeactivationTime(0);
}

// =============================================================================================
//                                   CONSTRAINTS
// =============================================================================================
// Pivots, axes and frames are in the bodies' own frames (Bullet's convention).
BW_EXPORT void Bullet_Constraint_ObjectPoint(int ObjIndex, V3 PivotPoint) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex);
    if (!a) return;
    addConstraint(new btPoint2PointConstraint(*a, bt(PivotPoint)), false);
}

BW_EXPORT void Bullet_Constraint_ObjectPointObject(int ObjIndex_A, int ObjIndex_B, V3 PivotPoint_A,
                                                   V3 PivotPoint_B) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    btRigidBody* b = rigid(ObjIndex_B);
    if (!a || !b || a == b) return;
    addConstraint(new btPoint2PointConstraint(*a, *b, bt(PivotPoint_A), bt(PivotPoint_B)), true);
}

BW_EXPORT void Bullet_Constraint_ObjectHinge_Matrix(int ObjIndex_A, M44 Matrix_A,
                                                    VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    if (!a) return;
    addConstraint(new btHingeConstraint(*a, fromD3D(Matrix_A), useReferenceFrameA != 0), false);
}

BW_EXPORT void Bullet_Constraint_ObjectHinge_PivotAndAxis(int ObjIndex_A, V3 Pivot_A, V3 Axis_A,
                                                          VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    if (!a) return;
    btVector3 axis = bt(Axis_A);
    if (axis.length2() < 1e-12) axis = btVector3(0, 0, 1);
    addConstraint(new btHingeConstraint(*a, bt(Pivot_A), axis.normalized(), useReferenceFrameA != 0),
                  false);
}

BW_EXPORT void Bullet_Constraint_ObjectHingeObject_Matrix(int ObjIndex_A, int ObjIndex_B, M44 Matrix_A,
                                                          M44 Matrix_B, VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    btRigidBody* b = rigid(ObjIndex_B);
    if (!a || !b || a == b) return;
    addConstraint(new btHingeConstraint(*a, *b, fromD3D(Matrix_A), fromD3D(Matrix_B),
                                        useReferenceFrameA != 0),
                  true);
}

BW_EXPORT void Bullet_Constraint_ObjectHingeObject_PivotAndAxis(int ObjIndex_A, int ObjIndex_B,
                                                                V3 PivotPoint_A, V3 PivotPoint_B,
                                                                V3 Axis_A, V3 Axis_B,
                                                                VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    btRigidBody* b = rigid(ObjIndex_B);
    if (!a || !b || a == b) return;
    btVector3 axA = bt(Axis_A), axB = bt(Axis_B);
    if (axA.length2() < 1e-12) axA = btVector3(0, 0, 1);
    if (axB.length2() < 1e-12) axB = axA;
    btVector3 nA = axA.normalized(), nB = axB.normalized();
    addConstraint(new btHingeConstraint(*a, *b, bt(PivotPoint_A), bt(PivotPoint_B), nA, nB,
                                        useReferenceFrameA != 0),
                  true);
}

BW_EXPORT void Bullet_Constraint_ObjectSlider(int ObjIndex_A, M44 Matrix_A, VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    if (!a) return;
    // Bullet's one-body slider slides the body along the X axis of its frame, against the world.
    addConstraint(new btSliderConstraint(*a, fromD3D(Matrix_A), useReferenceFrameA != 0), false);
}

BW_EXPORT void Bullet_Constraint_ObjectSliderObject(int ObjIndex_A, int ObjIndex_B, M44 Matrix_A,
                                                    M44 Matrix_B, VBBOOL useReferenceFrameA) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    btRigidBody* b = rigid(ObjIndex_B);
    if (!a || !b || a == b) return;
    addConstraint(new btSliderConstraint(*a, *b, fromD3D(Matrix_A), fromD3D(Matrix_B),
                                         useReferenceFrameA != 0),
                  true);
}

BW_EXPORT void Bullet_Constraint_ObjectConeTwist(int ObjIndex_A, M44 Matrix_A) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    if (!a) return;
    addConstraint(new btConeTwistConstraint(*a, fromD3D(Matrix_A)), false);
}

BW_EXPORT void Bullet_Constraint_ObjectConeTwistObject(int ObjIndex_A, int ObjIndex_B, M44 Matrix_A,
                                                       M44 Matrix_B) {
    Guard lock(g_lock);
    btRigidBody* a = rigid(ObjIndex_A);
    btRigidBody* b = rigid(ObjIndex_B);
    if (!a || !b || a == b) return;
    addConstraint(new btConeTwistConstraint(*a, *b, fromD3D(Matrix_A), fromD3D(Matrix_B)), true);
}

// =============================================================================================
//                                   VEHICLES
// =============================================================================================
// The chassis is the convex hull of the car mesh, moved by ShapeDelta (mesh space); its centre
// of mass is the mesh point MassBarycenter. Wheel connection points, directions and axles are
// given in the mesh's space (the space the car is drawn in) and carried into the chassis frame.
// The car's forward is +Z, up +Y, right +X; positive engine force drives it forward and positive
// steering turns it towards +X.
BW_EXPORT int Bullet_Vehicle_Create(void* pVertices, void* pIndices, int numVertices,
                                    int NumberBytesPerVertex, int numFacs, VBBOOL Is16BitIndices,
                                    V3 ShapeDelta, V3 MassBarycenter, M44 WorldMatrix, float Mass,
                                    float Margin) {
    Guard lock(g_lock);
    World* w = world();
    MeshData d = readMesh(pVertices, pIndices, numVertices, NumberBytesPerVertex, numFacs,
                          Is16BitIndices != 0);
    const M44& W = WorldMatrix;
    btTransform b0;
    b0.setBasis(rotationOf(W));
    b0.setOrigin(xformPoint(bt(MassBarycenter), W));
    M44 pre = mul(W, toD3D(b0.inverse()));
    if (!(Mass > 0) || !std::isfinite(Mass)) Mass = 100.0f;

    btCollisionShape* shape;
    if (d.vertices.empty()) {
        btBoxShape* box = new btBoxShape(btVector3(1, 0.5f, 2));
        shape = box;
    } else {
        std::vector<btVector3> pts;
        pts.reserve(d.vertices.size());
        btVector3 delta = bt(ShapeDelta);
        for (const btVector3& v : d.vertices) pts.push_back(xformPoint(v + delta, pre));
        shape = hullOf(pts, Margin);
    }
    int index = addRigidBody(shape, Mass, b0, pre, true, K_VEHICLE);
    Entry& e = w->entries[index];
    btRigidBody* chassis = e.body;
    chassis->forceActivationState(DISABLE_DEACTIVATION);

    btRaycastVehicle::btVehicleTuning tuning;
    VehicleRaycaster* rc = new VehicleRaycaster(w->world, chassis);
    btRaycastVehicle* v = new btRaycastVehicle(tuning, chassis, rc);
    v->setCoordinateSystem(0, 1, 2);
    w->world->addVehicle(v);
    e.vehicle = v;
    e.raycaster = rc;
    return index;
}

BW_EXPORT void Bullet_Vehicle_AddWheel(int ObjIndex, float Dx, float Dy, float Dz, float Radius,
                                       float SuspensionRestLength, VBBOOL IsFrontWheel,
                                       float DirectionX, float DirectionY, float DirectionZ,
                                       float AxleX, float AxleY, float AxleZ) {
    Guard lock(g_lock);
    Entry* e = entry(ObjIndex);
    if (!e || !e->vehicle) return;
    btVector3 conn = xformPoint(btVector3(Dx, Dy, Dz), e->pre);
    btVector3 dir = xformVector(btVector3(DirectionX, DirectionY, DirectionZ), e->pre);
    btVector3 axle = xformVector(btVector3(AxleX, AxleY, AxleZ), e->pre);
    dir = dir.length2() > 1e-12 ? dir.normalized() : btVector3(0, -1, 0);
    axle = axle.length2() > 1e-12 ? axle.normalized() : btVector3(-1, 0, 0);
    if (!(Radius > 0)) Radius = 0.5f;
    if (!(SuspensionRestLength >= 0)) SuspensionRestLength = 0.6f;
    btRaycastVehicle::btVehicleTuning tuning;
    btWheelInfo& wi = e->vehicle->addWheel(conn, dir, axle, SuspensionRestLength, Radius, tuning,
                                           IsFrontWheel != 0);
    // Bullet.vb's defaults for Bullet_Vehicle_SetWheelTuning
    wi.m_suspensionStiffness = 20.0f;
    wi.m_wheelsDampingRelaxation = 1.5f;
    wi.m_wheelsDampingCompression = 1.0f;
    wi.m_frictionSlip = 6.0f;
    wi.m_rollInfluence = 0.1f;
    wi.m_maxSuspensionTravelCm = 999.0f;
    // Enough for the chassis mass to land on its wheels without bottoming out.
    wi.m_maxSuspensionForce = std::max(6000.0f, 10.0f * e->mass * 9.8f / 4.0f);
    e->vehicle->resetSuspension();
    for (int i = 0; i < e->vehicle->getNumWheels(); ++i) e->vehicle->updateWheelTransform(i, false);
}

BW_EXPORT void Bullet_Vehicle_SetWheelTuning(int ObjIndex, int WheelIndex, float SuspensionStiffness,
                                             float SuspensionDamping, float SuspensionCompression,
                                             float WheelFriction, float RollInfluence,
                                             float MaxSuspensionTravelCm) {
    Guard lock(g_lock);
    btRaycastVehicle* v = vehicle(ObjIndex);
    if (!v || WheelIndex < 0 || WheelIndex >= v->getNumWheels()) return;
    btWheelInfo& wi = v->getWheelInfo(WheelIndex);
    wi.m_suspensionStiffness = SuspensionStiffness;
    wi.m_wheelsDampingRelaxation = SuspensionDamping;
    wi.m_wheelsDampingCompression = SuspensionCompression;
    wi.m_frictionSlip = WheelFriction;
    wi.m_rollInfluence = RollInfluence;
    wi.m_maxSuspensionTravelCm = MaxSuspensionTravelCm;
}

BW_EXPORT M44 Bullet_Vehicle_GetMatrix(int ObjIndex) {
    Guard lock(g_lock);
    if (btRigidBody* b = rigid(ObjIndex)) return toD3D(b->getWorldTransform());
    return identity();
}

BW_EXPORT M44 Bullet_Vehicle_GetMatrixScaled(int ObjIndex) {
    Guard lock(g_lock);
    Entry* e = entry(ObjIndex);
    if (e && e->body) return mul(e->pre, toD3D(e->body->getWorldTransform()));
    return identity();
}

// Writes the world matrices of the wheels (at most 4, the size of the callers' arrays): centre
// of the wheel, axle along X, turned by steering and spin.
BW_EXPORT void Bullet_Vehicle_GetWheelMatrices(int ObjIndex, void* pMatrices) {
    Guard lock(g_lock);
    btRaycastVehicle* v = vehicle(ObjIndex);
    if (!v || !pMatrices) return;
    int n = std::min(v->getNumWheels(), 4);
    for (int i = 0; i < n; ++i) {
        v->updateWheelTransform(i, false);
        M44 m = toD3D(v->getWheelTransformWS(i));
        std::memcpy(static_cast<unsigned char*>(pMatrices) + (size_t)i * sizeof(M44), &m, sizeof m);
    }
}

BW_EXPORT void Bullet_Vehicle_SetEngineForce(int ObjIndex, int WheelIndex, float Force) {
    Guard lock(g_lock);
    btRaycastVehicle* v = vehicle(ObjIndex);
    if (!v || WheelIndex < 0 || WheelIndex >= v->getNumWheels()) return;
    v->applyEngineForce(Force, WheelIndex);
    if (Force != 0) wake(v->getRigidBody());
}

BW_EXPORT void Bullet_Vehicle_SetBrakingForce(int ObjIndex, int WheelIndex, float Force) {
    Guard lock(g_lock);
    btRaycastVehicle* v = vehicle(ObjIndex);
    if (!v || WheelIndex < 0 || WheelIndex >= v->getNumWheels()) return;
    v->setBrake(Force, WheelIndex);
}

BW_EXPORT void Bullet_Vehicle_SetSteeringValue(int ObjIndex, int WheelIndex, float SteeringValue) {
    Guard lock(g_lock);
    btRaycastVehicle* v = vehicle(ObjIndex);
    if (!v || WheelIndex < 0 || WheelIndex >= v->getNumWheels()) return;
    v->setSteeringValue(SteeringValue, WheelIndex);
}

// =============================================================================================
//                                   SOFT BODIES
// =============================================================================================
BW_EXPORT void Bullet_SoftObj_TuneParams(int ObjIndex, float LinearStiffness, float AngularStiffness,
                                         float Damping, float DynamicFriction,
                                         float RigidContactHardness, float KineticContactHardness,
                                         float SoftContactHardness, float AnchorHardness) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s) return;
    auto unit = [](float v) { return std::min(std::max(v, 0.0f), 1.0f); };
    btSoftBody::Material* m = s->m_materials[0];
    m->m_kLST = std::max(unit(LinearStiffness), 0.0001f);
    m->m_kAST = unit(AngularStiffness);
    s->m_cfg.kDP = unit(Damping);
    s->m_cfg.kDF = unit(DynamicFriction);
    s->m_cfg.kCHR = unit(RigidContactHardness);
    s->m_cfg.kKHR = unit(KineticContactHardness);
    s->m_cfg.kSHR = unit(SoftContactHardness);
    s->m_cfg.kAHR = unit(AnchorHardness);
    s->m_bUpdateRtCst = true;
}

BW_EXPORT void Bullet_SoftObj_SetDamping(int ObjIndex, float Damping) {
    Guard lock(g_lock);
    if (btSoftBody* s = soft(ObjIndex)) s->m_cfg.kDP = std::min(std::max(Damping, 0.0f), 1.0f);
}

BW_EXPORT float Bullet_SoftObj_GetDamping(int ObjIndex) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    return s ? (float)s->m_cfg.kDP : 0.0f;
}

BW_EXPORT void Bullet_SoftObj_TuneAeroParams(int ObjIndex, V3 WindVelocity, float AeroLift,
                                             float AeroDrag) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s) return;
    s->m_cfg.aeromodel = btSoftBody::eAeroModel::V_TwoSidedLiftDrag;
    s->m_cfg.kLF = std::max(AeroLift, 0.0f);
    s->m_cfg.kDG = std::max(AeroDrag, 0.0f);
    s->setWindVelocity(bt(WindVelocity));
}

BW_EXPORT void Bullet_SoftObj_TuneVolumeParams(int ObjIndex, float VolumeStiffness,
                                               float PressureCoeff, float VolumeConversationCoeff,
                                               float PoseMatchingCoeff,
                                               float MaximumVolumeRatioForPose) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s) return;
    s->m_materials[0]->m_kVST = std::min(std::max(VolumeStiffness, 0.0f), 1.0f);
    s->m_cfg.kPR = PressureCoeff;
    s->m_cfg.kVC = std::max(VolumeConversationCoeff, 0.0f);
    s->m_cfg.kMT = std::min(std::max(PoseMatchingCoeff, 0.0f), 1.0f);
    s->m_cfg.maxvolume = MaximumVolumeRatioForPose;
    bool volume = PressureCoeff != 0 || VolumeConversationCoeff > 0;
    bool frame = PoseMatchingCoeff > 0;
    // The pose (rest shape and volume) is the shape the body has now.
    if ((volume || frame) && s->m_faces.size() > 0) s->setPose(volume, frame);
    else if (frame) s->setPose(false, true);
    s->m_bUpdateRtCst = true;
}

BW_EXPORT void Bullet_SoftObj_TuneSolverParams(int ObjIndex, float VelocitiesCorrectionFactor,
                                               int VelocitiesSolverIterations,
                                               int PositionsSolverIterations,
                                               int DriftSolverIterations,
                                               int ClusterSolverIterations, float Timescale) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s) return;
    s->m_cfg.kVCF = VelocitiesCorrectionFactor;
    s->m_cfg.viterations = std::max(VelocitiesSolverIterations, 0);
    s->m_cfg.piterations = std::max(PositionsSolverIterations, 1);
    s->m_cfg.diterations = std::max(DriftSolverIterations, 0);
    s->m_cfg.citerations = std::max(ClusterSolverIterations, 0);
    s->m_cfg.timescale = Timescale > 0 ? Timescale : 1.0f;
}

BW_EXPORT void Bullet_SoftObj_UseClusters(int ObjIndex, int ClusterCount, float SoftVsRigidHardness,
                                          float SoftVsRigidImpulseSplit, float SoftVsSoftHardness,
                                          float SoftVsSoftImpulseSplit, float SoftVsKineticHardness,
                                          float SoftVsKineticImpulseSplit) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s || s->m_nodes.size() == 0) return;
    s->m_cfg.kSRHR_CL = SoftVsRigidHardness;
    s->m_cfg.kSR_SPLT_CL = SoftVsRigidImpulseSplit;
    s->m_cfg.kSSHR_CL = SoftVsSoftHardness;
    s->m_cfg.kSS_SPLT_CL = SoftVsSoftImpulseSplit;
    s->m_cfg.kSKHR_CL = SoftVsKineticHardness;
    s->m_cfg.kSK_SPLT_CL = SoftVsKineticImpulseSplit;
    s->m_cfg.collisions = btSoftBody::fCollision::CL_SS | btSoftBody::fCollision::CL_RS |
                          btSoftBody::fCollision::CL_SELF;
    s->generateClusters(std::max(ClusterCount, 1));
    s->m_bUpdateRtCst = true;
}

// A soft body with one node per vertex of the mesh (node i is vertex i, so the program can copy
// the nodes back into the same vertex buffer) and one face per triangle. Vertices that share a
// position (seams of texture coordinates) are tied by rigid zero-length links.
BW_EXPORT int Bullet_SoftObj_CreateSoftObject(void* pVertices, void* pIndices, int numVertices,
                                              int NumberBytesPerVertex, int numFacs,
                                              VBBOOL Is16BitIndices, M44 WorldMatrix, float Mass,
                                              float Margin, int BendingConstraintsDist) {
    Guard lock(g_lock);
    World* w = world();
    MeshData d = readMesh(pVertices, pIndices, numVertices, NumberBytesPerVertex, numFacs,
                          Is16BitIndices != 0);
    std::vector<btVector3> x;
    std::vector<std::vector<int>> welds;
    x.reserve(d.vertices.size());
    for (const btVector3& v : d.vertices) x.push_back(xformPoint(v, WorldMatrix));
    if (x.empty()) x.push_back(row(WorldMatrix, 3));
    btSoftBody* sb = new btSoftBody(&w->world->getWorldInfo(), (int)x.size(), &x[0], nullptr);

    // Links along the triangles' edges, faces for the triangles
    std::set<std::pair<int, int>> edges;
    for (size_t i = 0; i + 2 < d.triangles.size(); i += 3) {
        int t[3] = {d.triangles[i], d.triangles[i + 1], d.triangles[i + 2]};
        if (t[0] == t[1] || t[1] == t[2] || t[0] == t[2]) continue;
        for (int k = 0; k < 3; ++k) {
            int a = t[k], b = t[(k + 1) % 3];
            if (edges.insert(std::make_pair(std::min(a, b), std::max(a, b))).second) sb->appendLink(a, b);
        }
        sb->appendFace(t[0], t[1], t[2]);
    }

    // Weld coincident vertices: each vertex is tied to the first vertex found within eps of it
    // (searching the neighbouring cells of a grid of cell size eps).
    if (x.size() > 1) {
        btVector3 mn = x[0], mx = x[0];
        for (const btVector3& p : x) {
            mn.setMin(p);
            mx.setMax(p);
        }
        const btScalar eps = std::max<btScalar>((mx - mn).length() * 1e-5f, 1e-6f);
        typedef std::tuple<long long, long long, long long> Cell;
        std::map<Cell, std::vector<int>> grid;
        std::map<int, std::vector<int>> groups;
        btSoftBody::Material* weld = nullptr;
        for (int i = 0; i < (int)x.size(); ++i) {
            long long cx = (long long)std::floor(x[i].x() / eps);
            long long cy = (long long)std::floor(x[i].y() / eps);
            long long cz = (long long)std::floor(x[i].z() / eps);
            int rep = -1;
            for (int dx = -1; dx <= 1 && rep < 0; ++dx)
                for (int dy = -1; dy <= 1 && rep < 0; ++dy)
                    for (int dz = -1; dz <= 1 && rep < 0; ++dz) {
                        auto it = grid.find(Cell(cx + dx, cy + dy, cz + dz));
                        if (it == grid.end()) continue;
                        for (int j : it->second)
                            if ((x[j] - x[i]).length() <= eps) {
                                rep = j;
                                break;
                            }
                    }
            if (rep < 0) {
                grid[Cell(cx, cy, cz)].push_back(i);
                continue;
            }
            if (!weld) {
                weld = sb->appendMaterial();
                weld->m_kLST = 1;
                weld->m_kAST = 1;
                weld->m_kVST = 1;
            }
            sb->appendLink(rep, i, weld);
            std::vector<int>& grp = groups[rep];
            if (grp.empty()) grp.push_back(rep);
            grp.push_back(i);
        }
        for (auto& kv : groups) welds.push_back(kv.second);
    }

    if (Mass > 0 && std::isfinite(Mass)) sb->setTotalMass(Mass, false);
    softDefaults(sb, Margin, BendingConstraintsDist, false);
    int index = addSoftBody(sb);
    g->entries[index].welds.swap(welds);
    return index;
}

// A patch of NodeCount_x by NodeCount_z nodes, Size_x by Size_z wide in its XZ plane and
// centred on its origin (the parachute's ropes meet its corners at +-Size/2), turned by
// yaw/pitch/roll (as D3DX's RotationYawPitchRoll) and moved to Pos. Node iz*NodeCount_x + ix
// sits at x = Size_x * (ix/(NodeCount_x-1) - 1/2), z likewise: the order of the program's flat
// grid mesh. FixedSides pins, by bit: 1 node (0,0), 2 (last x,0),
// 4 (0,last z), 8 (last x,last z), 16 (mid x,0), 32 (0,mid z), 64 (last x,mid z),
// 128 (mid x,last z), 256 the centre.
BW_EXPORT int Bullet_SoftObj_CreateCloth(float Size_x, float Size_z, int NodeCount_x, int NodeCount_z,
                                         float Pos_x, float Pos_y, float Pos_z, float Yaw, float Pitch,
                                         float Roll, int FixedSides, float TotalMass, float Margin,
                                         int BendingConstraintsDist) {
    Guard lock(g_lock);
    World* w = world();
    int rx = std::max(NodeCount_x, 2), rz = std::max(NodeCount_z, 2);
    btTransform t(btQuaternion(Yaw, Pitch, Roll), btVector3(Pos_x, Pos_y, Pos_z));
    const btScalar hx = 0.5f * Size_x, hz = 0.5f * Size_z;
    btVector3 c00 = t * btVector3(-hx, 0, -hz);
    btVector3 c10 = t * btVector3(+hx, 0, -hz);
    btVector3 c01 = t * btVector3(-hx, 0, +hz);
    btVector3 c11 = t * btVector3(+hx, 0, +hz);
    btSoftBody* sb = btSoftBodyHelpers::CreatePatch(w->world->getWorldInfo(), c00, c10, c01, c11, rx,
                                                    rz, 0, true);
    auto idx = [rx](int ix, int iz) { return iz * rx + ix; };
    const int pins[9][2] = {{0, 0},          {rx - 1, 0},          {0, rz - 1},
                            {rx - 1, rz - 1}, {(rx - 1) / 2, 0},   {0, (rz - 1) / 2},
                            {rx - 1, (rz - 1) / 2}, {(rx - 1) / 2, rz - 1},
                            {(rx - 1) / 2, (rz - 1) / 2}};
    for (int bit = 0; bit < 9; ++bit)
        if (FixedSides & (1 << bit)) sb->setMass(idx(pins[bit][0], pins[bit][1]), 0);
    if (TotalMass > 0 && std::isfinite(TotalMass)) sb->setTotalMass(TotalMass, false);
    softDefaults(sb, Margin, BendingConstraintsDist, true);
    return addSoftBody(sb);
}

// SegmentCount segments, so SegmentCount + 1 nodes from FromPoint (node 0) to ToPoint (the
// last node), as many rings as the program's rope mesh has. FixedSides: 1 pins the start,
// 2 the end.
BW_EXPORT int Bullet_SoftObj_CreateRope(V3 FromPoint, V3 ToPoint, int SegmentCount, int FixedSides,
                                        float TotalMass, float Margin, int BendingConstraintsDist) {
    Guard lock(g_lock);
    World* w = world();
    int segments = std::max(SegmentCount, 1);
    btSoftBody* sb = btSoftBodyHelpers::CreateRope(w->world->getWorldInfo(), bt(FromPoint),
                                                   bt(ToPoint), segments - 1, FixedSides & 3);
    if (TotalMass > 0 && std::isfinite(TotalMass)) sb->setTotalMass(TotalMass, false);
    softDefaults(sb, Margin, BendingConstraintsDist, false);
    sb->m_cfg.piterations = 16;  // ropes carry heavy bodies: stiffer than the default 2
    return addSoftBody(sb);
}

BW_EXPORT int Bullet_SoftObj_GetNodesCount(int ObjIndex) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    return s ? s->m_nodes.size() : 0;
}

// Writes min(NodesCount, nodes) positions as 3 floats each (all nodes when NodesCount < 0).
BW_EXPORT void Bullet_SoftObj_GetNodes(int ObjIndex, void* pNodes, int NodesCount) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s || !pNodes) return;
    int n = s->m_nodes.size();
    if (NodesCount >= 0) n = std::min(n, NodesCount);
    float* out = static_cast<float*>(pNodes);
    for (int i = 0; i < n; ++i) {
        const btVector3& p = s->m_nodes[i].m_x;
        out[i * 3 + 0] = (float)p.x();
        out[i * 3 + 1] = (float)p.y();
        out[i * 3 + 2] = (float)p.z();
    }
}

BW_EXPORT int Bullet_SoftObj_GetFacesCount(int ObjIndex) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    return s ? s->m_faces.size() : 0;
}

// Writes three 32-bit node indices per face.
BW_EXPORT void Bullet_SoftObj_GetFaces(int ObjIndex, void* pFaces) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s || !pFaces || s->m_nodes.size() == 0) return;
    int32_t* out = static_cast<int32_t*>(pFaces);
    const btSoftBody::Node* base = &s->m_nodes[0];
    for (int f = 0; f < s->m_faces.size(); ++f)
        for (int k = 0; k < 3; ++k) out[f * 3 + k] = (int32_t)(s->m_faces[f].m_n[k] - base);
}

BW_EXPORT void Bullet_SoftObj_ApplyForce(int ObjIndex, V3 Force, int Node) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s) return;
    int n = lastNode(s, Node);
    if (n < 0 || !finite(bt(Force))) return;
    wake(s);
    s->addForce(bt(Force), n);
}

BW_EXPORT void Bullet_SoftObj_Cut(int ObjIndex, V3 Position, float Radius, float Accuracy) {
    Guard lock(g_lock);
    btSoftBody* s = soft(ObjIndex);
    if (!s || !(Radius > 0)) return;
    ImplicitSphere sphere(bt(Position), Radius);
    // The cut faces may no longer form one piece: no face tree for them (see softDefaults).
    s->m_cfg.collisions &= ~(int)btSoftBody::fCollision::VF_SS;
    s->refine(&sphere, Accuracy > 0 ? Accuracy : 0.0001f, true);
    s->m_bUpdateRtCst = true;
    wake(s);
}

// Node -1 is the last node. The anchor keeps the node where it is now, relative to the body.
BW_EXPORT void Bullet_SoftObj_LinkToRigid(int SoftBodyIndex, int Node, int RigidBodyIndex,
                                          VBBOOL DisableCollisionBetweenLinkedBodies) {
    Guard lock(g_lock);
    btSoftBody* s = soft(SoftBodyIndex);
    btRigidBody* b = rigid(RigidBodyIndex);
    if (!s || !b) return;
    int n = lastNode(s, Node);
    if (n < 0) return;
    s->appendAnchor(n, b, DisableCollisionBetweenLinkedBodies != 0, 1);
    wake(s);
    wake(b);
}
