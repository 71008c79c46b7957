// The effect of the Material System Tester example: the vertices are transformed by
// WorldViewProjectionMatrix and textured from BaseMap.
float4x4 WorldViewProjectionMatrix;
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
    Out.Position = mul(Position, WorldViewProjectionMatrix);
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
