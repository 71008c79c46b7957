// Placeholder effect for the examples (Simple.fx, Vert1.fx, Vert2.fx): the vertices are transformed
// by WorldViewProj, swayed by TheTime, and textured from BaseMap.
float4x4 WorldViewProj;
float TheTime = 0;
texture BaseMap;

sampler BaseSampler = sampler_state
{
    Texture = <BaseMap>;
    MinFilter = Linear;
    MagFilter = Linear;
};

struct VS_OUTPUT
{
    float4 Position : POSITION;
    float2 TexCoord : TEXCOORD0;
};

VS_OUTPUT TransformVS(float4 Position : POSITION, float2 TexCoord : TEXCOORD0)
{
    VS_OUTPUT Out;
    Position.y += sin(TheTime + Position.x) * 0.1;
    Out.Position = mul(Position, WorldViewProj);
    Out.TexCoord = TexCoord;
    return Out;
}

float4 TexturePS(float2 TexCoord : TEXCOORD0) : COLOR
{
    return tex2D(BaseSampler, TexCoord);
}

technique TransformTexture
{
    pass P0
    {
        VertexShader = compile vs_1_1 TransformVS();
        PixelShader = compile ps_1_1 TexturePS();
    }
}
