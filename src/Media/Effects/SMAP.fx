// Shadow map effect in its plainest form.
// RenderShadow writes the light-space depth of the shadow casters into the R32F shadow map.
// The RenderScene techniques write the shadow of each pixel into the final map: black, with
// alpha = how much the pixel is shadowed. Hard and the Fast/Test techniques take one sample of
// the shadow map, Soft1..Soft9 average four samples spread by 1..9 texels.
// DrawShadowQuad shows the shadow map, with its depths stretched by VSM_Zstart and VSM_Zrange.
// DirectX_Effects.vb rewrites the SMAP_SIZE line and, for linear filtering, the two filter lines.

#define SMAP_SIZE 1024

float4x4 WorldViewProj;     // world * view * projection of the current pass
float4x4 TexTransform;      // world * light view-projection * texture scale and bias
texture  ShadowMap;
float    Bias = 0.000001;
float    FilterGain = 2.0;
float    VSM_Zstart = 0.0;
float    VSM_Zrange = 1.0;

sampler ShadowSampler = sampler_state
{
    Texture = <ShadowMap>;
    MinFilter = Point;
    MagFilter = Point;
    MipFilter = None;
    AddressU = Clamp;
    AddressV = Clamp;
};

// ---------------------------------------------------------------- shadow map
void VS_Shadow(float4 pos : POSITION, out float4 oPos : POSITION, out float2 oDepth : TEXCOORD0)
{
    oPos = mul(pos, WorldViewProj);
    oDepth = oPos.zw;
}

float4 PS_Shadow(float2 depth : TEXCOORD0) : COLOR
{
    return depth.x / depth.y;
}

// ---------------------------------------------------------------- scene
void VS_Scene(float4 pos : POSITION, out float4 oPos : POSITION, out float4 oTex : TEXCOORD0)
{
    oPos = mul(pos, WorldViewProj);
    oTex = mul(pos, TexTransform);
}

float Lit(float2 uv, float depth)
{
    return (tex2D(ShadowSampler, uv).r + Bias < depth) ? 0.0 : 1.0;
}

float4 PS_Hard(float4 tex : TEXCOORD0) : COLOR
{
    float depth = tex.z / tex.w;
    float shadow = 1.0 - Lit(tex.xy / tex.w, depth);
    return float4(0, 0, 0, saturate(shadow * FilterGain));
}

float4 PS_Soft(float4 tex : TEXCOORD0, uniform float texels) : COLOR
{
    float2 uv = tex.xy / tex.w;
    float depth = tex.z / tex.w;
    float d = texels / SMAP_SIZE;
    float lit = Lit(uv + float2(-d, -d), depth) + Lit(uv + float2(d, -d), depth)
              + Lit(uv + float2(-d, d), depth) + Lit(uv + float2(d, d), depth);
    return float4(0, 0, 0, saturate((1.0 - lit / 4.0) * FilterGain));
}

// ---------------------------------------------------------------- shadow map view
void VS_Quad(float4 pos : POSITION, float2 uv : TEXCOORD0, out float4 oPos : POSITION, out float2 oUV : TEXCOORD0)
{
    oPos = pos;
    oUV = uv;
}

float4 PS_Quad(float2 uv : TEXCOORD0) : COLOR
{
    float z = (tex2D(ShadowSampler, uv).r - VSM_Zstart) / VSM_Zrange;
    return float4(z, z, z, 1);
}

// ---------------------------------------------------------------- techniques
technique RenderShadow
{
    pass P0 { VertexShader = compile vs_2_0 VS_Shadow(); PixelShader = compile ps_2_0 PS_Shadow(); }
}

technique RenderScene_Test  { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Fast5 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Fast4 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Fast3 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Fast2 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Fast1 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Hard  { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Hard(); } }
technique RenderScene_Soft1 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(1); } }
technique RenderScene_Soft2 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(2); } }
technique RenderScene_Soft3 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(3); } }
technique RenderScene_Soft4 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(4); } }
technique RenderScene_Soft5 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(5); } }
technique RenderScene_Soft6 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(6); } }
technique RenderScene_Soft7 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(7); } }
technique RenderScene_Soft8 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(8); } }
technique RenderScene_Soft9 { pass P0 { VertexShader = compile vs_2_0 VS_Scene(); PixelShader = compile ps_2_0 PS_Soft(9); } }

technique DrawShadowQuad
{
    pass P0 { VertexShader = compile vs_2_0 VS_Quad(); PixelShader = compile ps_2_0 PS_Quad(); }
}
